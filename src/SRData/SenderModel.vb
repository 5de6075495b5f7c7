Option Strict On
Option Infer On

Namespace SRData
''' <summary>
''' Describes the caller. Most OutlookAddinDataClient operations take it as their sender argument,
''' InitUser returns it, and EmailMsgModel carries one in a header. It holds two Guid and two
''' Integer identifiers, credential strings and an Options array of AddinOptionModel. It is
''' serialized like AddinOptionModel, and each property except ExtensionData raises PropertyChanged
''' on a change.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
System.Runtime.Serialization.DataContractAttribute(Name:="SenderModel", [Namespace]:="http://schemas.datacontract.org/2004/07/Fennorex.Framework.DataService.Models.Email"), _
Serializable()> _
Public Class SenderModel
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Keeps unknown incoming elements for the return trip, as in the other data-contract classes;
    ''' runtime serialization skips it.
    ''' </summary>
    <System.NonSerializedAttribute()> _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private AuthTokenField As String

    ''' <summary>
    ''' The Guid and Integer fields are value types. When the message omits them they keep their
    ''' type's default, never Nothing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private EmpIDField As System.Guid

    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private OfficeIDField As System.Guid

    ''' <summary>
    ''' Nothing is a valid value, so code that reads Options must allow for a missing array as well
    ''' as an empty one.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private OptionsField() As AddinOptionModel

    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private SupportIDField As Integer

    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private UIEmpIDField As Integer

    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private UserNameField As String

    ''' <summary>
    ''' Strings like this one travel in plain form as a DataMember, so any protection depends on the
    ''' binding's transport or message security.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private UserNamePasswordField As String

    <Global.System.ComponentModel.BrowsableAttribute(False)> _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property AuthToken() As String
        Get
            Return Me.AuthTokenField
        End Get
        Set(ByVal value As String)
            ' String properties use reference identity, so an equal but distinct string still
            ' raises the event.
            If (Object.ReferenceEquals(Me.AuthTokenField, value) <> True) Then
                Me.AuthTokenField = value
                Me.RaisePropertyChanged("AuthToken")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property EmpID() As System.Guid
        Get
            Return Me.EmpIDField
        End Get
        Set(ByVal value As System.Guid)
            ' Guids are compared by value. Setting EmpID to a Guid equal to the current one raises
            ' nothing, even if it was parsed from a new string.
            If (Me.EmpIDField.Equals(value) <> True) Then
                Me.EmpIDField = value
                Me.RaisePropertyChanged("EmpID")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property OfficeID() As System.Guid
        Get
            Return Me.OfficeIDField
        End Get
        Set(ByVal value As System.Guid)
            ' Same value comparison as EmpID.
            If (Me.OfficeIDField.Equals(value) <> True) Then
                Me.OfficeIDField = value
                Me.RaisePropertyChanged("OfficeID")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property Options() As AddinOptionModel()
        Get
            Return Me.OptionsField
        End Get
        Set(ByVal value() As AddinOptionModel)
            ' Compares array references only. Replacing an element inside the current array raises
            ' nothing; only assigning a different array, or Nothing, raises "Options".
            If (Object.ReferenceEquals(Me.OptionsField, value) <> True) Then
                Me.OptionsField = value
                Me.RaisePropertyChanged("Options")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property SupportID() As Integer
        Get
            Return Me.SupportIDField
        End Get
        Set(ByVal value As Integer)
            ' Integer value comparison: changing SupportID from 5 to 5 raises nothing, while 5 to
            ' 6 raises "SupportID".
            If (Me.SupportIDField.Equals(value) <> True) Then
                Me.SupportIDField = value
                Me.RaisePropertyChanged("SupportID")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property UIEmpID() As Integer
        Get
            Return Me.UIEmpIDField
        End Get
        Set(ByVal value As Integer)
            ' Same value rule as SupportID.
            If (Me.UIEmpIDField.Equals(value) <> True) Then
                Me.UIEmpIDField = value
                Me.RaisePropertyChanged("UIEmpID")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property UserName() As String
        Get
            Return Me.UserNameField
        End Get
        Set(ByVal value As String)
            If (Object.ReferenceEquals(Me.UserNameField, value) <> True) Then
                Me.UserNameField = value
                Me.RaisePropertyChanged("UserName")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property UserNamePassword() As String
        Get
            Return Me.UserNamePasswordField
        End Get
        Set(ByVal value As String)
            If (Object.ReferenceEquals(Me.UserNamePasswordField, value) <> True) Then
                Me.UserNamePasswordField = value
                Me.RaisePropertyChanged("UserNamePassword")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The names passed in are string literals. Renaming a property without updating its literal
    ''' leaves bound listeners watching a name that no longer exists.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
End Namespace
