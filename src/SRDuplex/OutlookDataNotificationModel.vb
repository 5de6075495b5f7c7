Imports System.ComponentModel
Imports System.Xml.Serialization


Namespace SRDuplex

    ''' <summary>
    ''' One e-mail address of a client as the service pushes it in CallBackModels.EmailAddresses.
    ''' EssentialsDuplex.UpdateData stores each member in the same-named column of
    ''' tblEmailAddressLookup; TableTS is the change stamp that later comes back as LastEmailSyncTS.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="OutlookDataNotificationModel", [Namespace]:="http://schemas.datacontract.org/2004/07/Fennorex.Essentials.Site.App_Code.WCF"),  _
     System.SerializableAttribute()>  _
    Public Class OutlookDataNotificationModel
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Holds any data members the data contract serializer reads from the service but this
        ''' class does not declare, so sending the object back keeps them. NonSerialized keeps this
        ''' buffer out of the binary serialization that the Serializable attribute allows.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' OptionalField lets binary deserialization accept a stream that lacks this member,
        ''' leaving Guid.Empty. The same rule holds for each field below, with 0, Nothing or False
        ''' as the default.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ClientGuidIDField As System.Guid

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ClientIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ClientNameField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EmailAddressField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EmailAddressIDField As Integer

        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IsDeletedField As Boolean

        ''' <summary>
        ''' An Integer stamp: when the service omits it, the value stays 0.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TableTSField As Integer

        ''' <summary>
        ''' The serializer fills this property on read and uses it on write. The property does no
        ''' checking and raises no change event.
        ''' </summary>
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' DataMember puts each property on the wire under its own name, so renaming a property
        ''' changes the contract with the service.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ClientGuidID() As System.Guid
            Get
                Return Me.ClientGuidIDField
            End Get
            Set
                ' The setter compares by value, so assigning the same Guid again raises no
                ' PropertyChanged. Only a real change stores the new value and notifies.
                If (Me.ClientGuidIDField.Equals(value) <> true) Then
                    Me.ClientGuidIDField = value
                    Me.RaisePropertyChanged("ClientGuidID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ClientID() As Integer
            Get
                Return Me.ClientIDField
            End Get
            Set
                ' Integer setters follow the same rule. For example, setting ClientID from 5 to 5
                ' is silent, while 5 to 6 raises PropertyChanged with "ClientID".
                If (Me.ClientIDField.Equals(value) <> true) Then
                    Me.ClientIDField = value
                    Me.RaisePropertyChanged("ClientID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ClientName() As String
            Get
                Return Me.ClientNameField
            End Get
            Set
                ' String setters compare references, not text. A different String object that
                ' holds the same characters counts as a change and raises the event. Assigning the
                ' same instance, or Nothing over Nothing, does not.
                If (Object.ReferenceEquals(Me.ClientNameField, value) <> true) Then
                    Me.ClientNameField = value
                    Me.RaisePropertyChanged("ClientName")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EmailAddress() As String
            Get
                Return Me.EmailAddressField
            End Get
            Set
                ' EmailAddress uses the same reference comparison as ClientName.
                If (Object.ReferenceEquals(Me.EmailAddressField, value) <> true) Then
                    Me.EmailAddressField = value
                    Me.RaisePropertyChanged("EmailAddress")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EmailAddressID() As Integer
            Get
                Return Me.EmailAddressIDField
            End Get
            Set
                If (Me.EmailAddressIDField.Equals(value) <> true) Then
                    Me.EmailAddressIDField = value
                    Me.RaisePropertyChanged("EmailAddressID")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IsDeleted() As Boolean
            Get
                Return Me.IsDeletedField
            End Get
            Set
                ' False over the default False raises nothing, so a record that is not deleted
                ' never notifies for this member unless it was True before.
                If (Me.IsDeletedField.Equals(value) <> true) Then
                    Me.IsDeletedField = value
                    Me.RaisePropertyChanged("IsDeleted")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property TableTS() As Integer
            Get
                Return Me.TableTSField
            End Get
            Set
                ' Setting the stamp to its current value is silent, so listeners see only actual
                ' stamp changes.
                If (Me.TableTSField.Equals(value) <> true) Then
                    Me.TableTSField = value
                    Me.RaisePropertyChanged("TableTS")
                End If
            End Set
        End Property

        ''' <summary>
        ''' With no handler attached, RaiseEvent does nothing, so setters work the same with or
        ''' without listeners.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Each setter calls this with its own property name, after the field is updated, so
        ''' handlers read the new value. It is Protected so a derived class can raise the event for
        ''' its own members.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
