Imports System.ServiceModel.Channels
Imports Prilelia.Enterprise.Types.Core

Namespace Service.Core
    ''' <summary>
    ''' Interface for message header issues
    ''' </summary>
    Public Interface IMessageHeaderProvider

        ''' <summary>
        ''' Receives the token header taken from each reply that carries one.
        ''' </summary>
        Sub SetHeader(header As WCFSoapHeader)

        Function GetHeader() As WCFSoapHeader

    End Interface
End Namespace
