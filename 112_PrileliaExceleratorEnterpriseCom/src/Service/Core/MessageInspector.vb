' Acts as a WCF endpoint behaviour that registers itself as a client message inspector. It copies
' the token header from each reply into the header provider and adds the stored header to each
' outgoing request. The provider must be assigned before any traffic flows, because both
' directions use it directly.
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.ServiceModel.Dispatcher
Imports Prilelia.Enterprise.Types.Core

Namespace Service.Core

    ''' <summary>
    ''' Client message inspector and endpoint behaviour which passes the token header
    ''' between outgoing requests and incoming replies.
    ''' </summary>
    Public Class MessageInspector
        Implements IClientMessageInspector, IEndpointBehavior

        Public Property MessageHeaderProvider As IMessageHeaderProvider

        Public Sub AfterReceiveReply(ByRef reply As Message, correlationState As Object) Implements IClientMessageInspector.AfterReceiveReply
            ' Only the first header that matches both name and namespace is stored, and a reply
            ' without it leaves the stored header unchanged.
            If reply.Headers IsNot Nothing AndAlso reply.Headers.Count > 0 Then
                For Each headerInfo As MessageHeaderInfo In reply.Headers
                    If headerInfo.Namespace = "http://www.vendor.example" AndAlso headerInfo.Name = "PrileliaToken" Then
                        MessageHeaderProvider.SetHeader(reply.Headers.GetHeader(Of WCFSoapHeader)("PrileliaToken", "http://www.vendor.example"))
                        Return
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' This is Overridable so derived inspectors can build their own header. Here nothing is
        ''' added until a reply or SetHeader has stored one.
        ''' </summary>
        Public Overridable Function BeforeSendRequest(ByRef request As Message, channel As IClientChannel) As Object Implements IClientMessageInspector.BeforeSendRequest
            If MessageHeaderProvider.GetHeader() IsNot Nothing Then
                request.Headers.Add(MessageHeader.CreateHeader("PrileliaToken", "http://www.vendor.example", MessageHeaderProvider.GetHeader()))
            End If
            Return Nothing
        End Function

        Public Sub AddBindingParameters(endpoint As ServiceEndpoint, bindingParameters As BindingParameterCollection) Implements IEndpointBehavior.AddBindingParameters
        End Sub

        ''' <summary>
        ''' Adding itself to the client runtime is what makes the inspector methods run. The other
        ''' behaviour hooks do nothing.
        ''' </summary>
        Public Sub ApplyClientBehavior(endpoint As ServiceEndpoint, clientRuntime As ClientRuntime) Implements IEndpointBehavior.ApplyClientBehavior
            clientRuntime.MessageInspectors.Add(Me)
        End Sub

        Public Sub ApplyDispatchBehavior(endpoint As ServiceEndpoint, endpointDispatcher As EndpointDispatcher) Implements IEndpointBehavior.ApplyDispatchBehavior
        End Sub

        Public Sub Validate(endpoint As ServiceEndpoint) Implements IEndpointBehavior.Validate
        End Sub

    End Class

End Namespace
