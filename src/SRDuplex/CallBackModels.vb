' A data contract that carries two arrays of sync and notification models and an integer count
' between a service and its callback client. Each property setter stores a new value only when it
' differs from the current one, and then calls RaisePropertyChanged so that bound listeners are
' told which member changed. Any data members the contract does not know about are kept in
' ExtensionData, so they survive a deserialize-then-serialize round trip.
Imports System.ComponentModel
Imports System.Xml.Serialization


Namespace SRDuplex
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CallBackModels", [Namespace]:="http://schemas.datacontract.org/2004/07/Fennorex.Essentials.Site.App_Code.WCF"),  _
     System.SerializableAttribute()>  _
    Public Class CallBackModels
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Marked NonSerialized, so binary serialization skips it, while the data contract
        ''' serializer fills it with unrecognized members.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets binary streams that lack this field still deserialize, leaving the
        ''' field Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ContactSyncField() As OutlookDataSyncModel
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ContactSyncCountField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EmailAddressesField() As OutlookDataNotificationModel
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ContactSync() As OutlookDataSyncModel()
            Get
                Return Me.ContactSyncField
            End Get
            Set
                ' This compares references, not contents. Assigning the same array instance again
                ' raises no event, and changing elements inside the current array raises nothing
                ' either.
                If (Object.ReferenceEquals(Me.ContactSyncField, value) <> true) Then
                    Me.ContactSyncField = value
                    Me.RaisePropertyChanged("ContactSync")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ContactSyncCount() As Integer
            Get
                Return Me.ContactSyncCountField
            End Get
            Set
                ' Integers compare by value, so setting 5 when the count is already 5 raises no
                ' event.
                If (Me.ContactSyncCountField.Equals(value) <> true) Then
                    Me.ContactSyncCountField = value
                    Me.RaisePropertyChanged("ContactSyncCount")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EmailAddresses() As OutlookDataNotificationModel()
            Get
                Return Me.EmailAddressesField
            End Get
            Set
                If (Object.ReferenceEquals(Me.EmailAddressesField, value) <> true) Then
                    Me.EmailAddressesField = value
                    Me.RaisePropertyChanged("EmailAddresses")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached. Callers must pass the exact
        ''' property name that bindings expect.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
