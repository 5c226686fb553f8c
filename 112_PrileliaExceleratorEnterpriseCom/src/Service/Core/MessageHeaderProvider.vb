' Keeps the token header in a single shared field, so every instance reads and writes the same
' value.
Imports Prilelia.Enterprise.Types.Core

Namespace Service.Core

    ''' <summary>
    ''' Default class implementing IMessageHeaderProvider
    ''' </summary>
    Public Class MessageHeaderProvider
        Implements IMessageHeaderProvider

        ''' <summary>
        ''' Shared across all instances, and Nothing until SetHeader is first called.
        ''' </summary>
        Private Shared _messageHeader As WCFSoapHeader

        Public Function GetHeader() As WCFSoapHeader Implements IMessageHeaderProvider.GetHeader
            Return _messageHeader
        End Function

        Public Sub SetHeader(header As WCFSoapHeader) Implements IMessageHeaderProvider.SetHeader
            _messageHeader = header
        End Sub

    End Class

End Namespace
