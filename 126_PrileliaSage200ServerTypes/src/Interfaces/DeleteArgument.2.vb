Namespace Interfaces

    ''' <summary>
    ''' Every delete handler must be a Sub taking one DeleteArgument.
    ''' </summary>
    Public Delegate Sub DeleteHandler(args As DeleteArgument)

End Namespace
