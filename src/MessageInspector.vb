' ReaderQuotaExtension is a WCF endpoint behavior that lifts the DataContractSerializer
' object-graph item limit to Integer.MaxValue for every operation of the endpoint's contract. It
' applies this on both the service dispatch and client sides. Validate and AddBindingParameters do
' nothing. MessageInspector declares no members.
Imports System.ServiceModel.Dispatcher
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description


Public Class MessageInspector

End Class
Public Class ReaderQuotaExtension
    Implements IEndpointBehavior
    Public Sub Validate(ByVal endpoint As ServiceEndpoint) Implements System.ServiceModel.Description.IEndpointBehavior.Validate
    End Sub
    Public Sub AddBindingParameters(ByVal endpoint As System.ServiceModel.Description.ServiceEndpoint, ByVal bindingParameters As System.ServiceModel.Channels.BindingParameterCollection) Implements System.ServiceModel.Description.IEndpointBehavior.AddBindingParameters
    End Sub
    Public Sub ApplyDispatchBehavior(ByVal endpoint As System.ServiceModel.Description.ServiceEndpoint, ByVal endpointDispatcher As System.ServiceModel.Dispatcher.EndpointDispatcher) Implements System.ServiceModel.Description.IEndpointBehavior.ApplyDispatchBehavior
        ModifyDataContractSerializerBehavior(endpoint)
    End Sub
    Public Sub ApplyClientBehavior(ByVal endpoint As System.ServiceModel.Description.ServiceEndpoint, ByVal clientRuntime As System.ServiceModel.Dispatcher.ClientRuntime) Implements System.ServiceModel.Description.IEndpointBehavior.ApplyClientBehavior
        ModifyDataContractSerializerBehavior(endpoint)
    End Sub
    Public Sub ModifyDataContractSerializerBehavior(ByVal endpoint As ServiceEndpoint)
        For Each operation As OperationDescription In endpoint.Contract.Operations
            ' Every operation must carry a DataContractSerializerOperationBehavior. Otherwise Find
            ' returns Nothing and this assignment throws.
            operation.Behaviors.Find(Of DataContractSerializerOperationBehavior).MaxItemsInObjectGraph = Integer.MaxValue
        Next
    End Sub
End Class
