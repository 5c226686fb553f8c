Namespace Interfaces

    ''' <summary>
    ''' Every dispose handler must be a Sub taking one DisposeArgument.
    ''' </summary>
    Public Delegate Sub DisposeHandler(args As DisposeArgument)

End Namespace
