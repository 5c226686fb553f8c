Namespace Core

    ''' <summary>
    ''' Interface for communication channel providers
    ''' </summary>
    Public Interface IChannelProvider(Of T)

        ''' <summary>
        ''' Whether a channel is new or reused is up to the implementation.
        ''' </summary>
        Function GetChannel() As T

    End Interface

End Namespace
