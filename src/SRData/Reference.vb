Option Strict On
Option Infer On

Namespace SRData
    
    ''' <summary>
    ''' Message contract for uploading an email message. Every field except FileByteStream is sent
    ''' as a SOAP header, and the stream is the only body member. This is the shape WCF needs to
    ''' stream the body instead of buffering it whole. Adding a second body member would break that.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="EmailMsgModel", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class EmailMsgModel
        
        ''' <summary>
        ''' Headers are read before the body is streamed, so the service can use these values before
        ''' it consumes the stream.
        ''' </summary>
        <System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public ActionID As Integer
        
        <System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public ClientID As Integer
        
        <System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public EmailID As Integer
        
        ''' <summary>
        ''' An Integer here, while SenderModel.EmpID is a Guid; the two values are separate and not
        ''' converted into each other.
        ''' </summary>
        <System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public EmpID As Integer
        
        <System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public InFolder As String
        
        ''' <summary>
        ''' Nullable, so a message without a receive date sends Nothing rather than a default date.
        ''' </summary>
        <System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public ReceivedOn As System.Nullable(Of Date)
        
        <System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public SentOn As System.Nullable(Of Date)
        
        ''' <summary>
        ''' A whole SenderModel is serialized into a header. Large Options arrays enlarge the
        ''' header, which is buffered, not streamed.
        ''' </summary>
        <System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public sender As SRData.SenderModel
        
        <System.ServiceModel.MessageHeaderAttribute([Namespace]:="http://tempuri.org/")>  _
        Public senderemailaddress As String
        
        ''' <summary>
        ''' With Order 0 and no other body member, this stream is the entire message body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public FileByteStream As System.IO.Stream
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies the ten arguments into the matching fields. It is the same mapping the flat
        ''' UploadEmailMsg overload builds field by field.
        ''' </summary>
        Public Sub New(ByVal ActionID As Integer, ByVal ClientID As Integer, ByVal EmailID As Integer, ByVal EmpID As Integer, ByVal InFolder As String, ByVal ReceivedOn As System.Nullable(Of Date), ByVal SentOn As System.Nullable(Of Date), ByVal sender As SRData.SenderModel, ByVal senderemailaddress As String, ByVal FileByteStream As System.IO.Stream)
            MyBase.New
            Me.ActionID = ActionID
            Me.ClientID = ClientID
            Me.EmailID = EmailID
            Me.EmpID = EmpID
            Me.InFolder = InFolder
            Me.ReceivedOn = ReceivedOn
            Me.SentOn = SentOn
            Me.sender = sender
            Me.senderemailaddress = senderemailaddress
            Me.FileByteStream = FileByteStream
        End Sub
    End Class
    
    ''' <summary>
    ''' Unwrapped, with no members, so the reply carries no body content. It exists only to give
    ''' UploadEmailMsg a message-contract return type.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UploadEmailMsgResponse
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    ''' <summary>
    ''' Proxy for IOutlookAddinService. Its constructors pick configuration, address and binding the
    ''' same way as OutlookAddinDataClient.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class OutlookAddinServiceClient
        Inherits System.ServiceModel.ClientBase(Of IOutlookAddinService)
        Implements IOutlookAddinService
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Hidden from IntelliSense so callers normally use the flat overload below. This overload
        ''' passes the message object straight to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UploadEmailMsg(ByVal request As EmailMsgModel) As UploadEmailMsgResponse Implements IOutlookAddinService.UploadEmailMsg
            Return MyBase.Channel.UploadEmailMsg(request)
        End Function
        
        ''' <summary>
        ''' Builds an EmailMsgModel from the separate arguments. It then calls through the
        ''' interface, which reaches the message-contract overload above, and discards the empty
        ''' response.
        ''' </summary>
        Public Sub UploadEmailMsg(ByVal ActionID As Integer, ByVal ClientID As Integer, ByVal EmailID As Integer, ByVal EmpID As Integer, ByVal InFolder As String, ByVal ReceivedOn As System.Nullable(Of Date), ByVal SentOn As System.Nullable(Of Date), ByVal sender As SRData.SenderModel, ByVal senderemailaddress As String, ByVal FileByteStream As System.IO.Stream)
            Dim inValue As EmailMsgModel = New EmailMsgModel()
            inValue.ActionID = ActionID
            inValue.ClientID = ClientID
            inValue.EmailID = EmailID
            inValue.EmpID = EmpID
            inValue.InFolder = InFolder
            inValue.ReceivedOn = ReceivedOn
            inValue.SentOn = SentOn
            inValue.sender = sender
            inValue.senderemailaddress = senderemailaddress
            inValue.FileByteStream = FileByteStream
            ' The cast is needed because both overloads share a name. Calling through
            ' IOutlookAddinService selects the overload that takes an EmailMsgModel.
            CType(Me, IOutlookAddinService).UploadEmailMsg(inValue)
        End Sub
    End Class
End Namespace
