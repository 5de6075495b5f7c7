Option Strict On
Option Infer On


Namespace SRData
''' <summary>
''' Carries one option as a pair of strings. It is serialized both by the data-contract serializer,
''' through the DataMember properties, and by runtime serialization through Serializable. Assigning
''' either string property raises PropertyChanged when the stored reference changes.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
 System.Runtime.Serialization.DataContractAttribute(Name:="AddinOptionModel", [Namespace]:="http://schemas.datacontract.org/2004/07/Fennorex.Framework.DataService.Models.Email"), _
 Serializable()> _
Public Class AddinOptionModel
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Holds incoming elements that match no DataMember so they are written back out on the next
    ''' send. NonSerialized keeps this field out of runtime serialization.
    ''' </summary>
    <System.NonSerializedAttribute()> _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

    ''' <summary>
    ''' OptionalField lets runtime deserialization succeed on a stream that lacks this field; the
    ''' field is then left as Nothing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private OptionNameField As String

    <System.Runtime.Serialization.OptionalFieldAttribute()> _
    Private OptionValueField As String

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    <Global.System.ComponentModel.BrowsableAttribute(False)> _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            ' ExtensionData raises no PropertyChanged, so it stays out of data binding and change
            ' tracking.
            Return Me.extensionDataField
        End Get
        Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
            Me.extensionDataField = value
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property OptionName() As String
        Get
            Return Me.OptionNameField
        End Get
        Set(ByVal value As String)
            ' The test is reference identity, not string equality. Assigning an equal string built
            ' separately (for example "On" read twice from a file) counts as a change and raises
            ' the event. Reassigning the same instance, or Nothing over Nothing, does nothing.
            If (Object.ReferenceEquals(Me.OptionNameField, value) <> True) Then
                Me.OptionNameField = value
                Me.RaisePropertyChanged("OptionName")
            End If
        End Set
    End Property

    <System.Runtime.Serialization.DataMemberAttribute()> _
    Public Property OptionValue() As String
        Get
            Return Me.OptionValueField
        End Get
        Set(ByVal value As String)
            ' Same reference-identity rule as OptionName, so an equal but distinct string still
            ' raises "OptionValue".
            If (Object.ReferenceEquals(Me.OptionValueField, value) <> True) Then
                Me.OptionValueField = value
                Me.RaisePropertyChanged("OptionValue")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies the event delegate to a local before testing it, so a handler removed on another
    ''' thread between the check and the call cannot cause a call on Nothing. With no subscribers
    ''' nothing happens.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
        If (Not (propertyChanged) Is Nothing) Then
            propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class
End Namespace
