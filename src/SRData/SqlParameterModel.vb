Option Strict On
Option Infer On


Namespace SRData
''' <summary>
''' Carries one name/value pair for the parameter arrays used by most OutlookAddinDataClient
''' operations. ParameterValue is typed Object, so the KnownType list (its own array type,
''' SenderModel, AddinOptionModel and its array) names the extra types the serializer will accept in
''' that slot.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
System.Runtime.Serialization.DataContractAttribute(Name:="SqlParameterModel", [Namespace]:="http://schemas.datacontract.org/2004/07/Fennorex.Essentials.Site.App_Code.WCF"), _
System.Runtime.Serialization.KnownTypeAttribute(GetType(PrivoRio.SRData.SqlParameterModel())), _
System.Runtime.Serialization.KnownTypeAttribute(GetType(PrivoRio.SRData.SenderModel)), _
System.Runtime.Serialization.KnownTypeAttribute(GetType(PrivoRio.SRData.AddinOptionModel())), _
System.Runtime.Serialization.KnownTypeAttribute(GetType(PrivoRio.SRData.AddinOptionModel)), _
Serializable()> _
Public Class SqlParameterModel
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    <System.NonSerializedAttribute()> _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    ''' <summary>
    ''' OptionalField lets runtime deserialization of a stream without this field succeed, leaving
    ''' it Nothing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private ParameterNameField As String

    ''' <summary>
    ''' Sent with its runtime type. A value that is neither a type the serializer handles by default
    ''' nor one listed in KnownType fails when the message is serialized, not when it is assigned.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private ParameterValueField As Object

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
    Public Property ParameterName() As String
        Get
            Return Me.ParameterNameField
        End Get
        Set(ByVal value As String)
            ' Reference identity, as in the other string setters.
            If (Object.ReferenceEquals(Me.ParameterNameField, value) <> True) Then
                Me.ParameterNameField = value
                Me.RaisePropertyChanged("ParameterName")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property ParameterValue() As Object
        Get
            Return Me.ParameterValueField
        End Get
        Set(ByVal value As Object)
            ' Reference identity on an Object treats boxed values as new each time. Assigning the
            ' Integer 3 twice boxes it twice, giving two references, so "ParameterValue" is raised
            ' again although the value is unchanged.
            If (Object.ReferenceEquals(Me.ParameterValueField, value) <> True) Then
                Me.ParameterValueField = value
                Me.RaisePropertyChanged("ParameterValue")
            End If
        End Set
    End Property

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Copies the handler before invoking it, so a concurrent unsubscribe cannot leave a call on
    ''' Nothing.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub

End Class
End Namespace
