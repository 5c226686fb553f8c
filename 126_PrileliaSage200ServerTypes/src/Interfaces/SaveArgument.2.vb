Namespace Interfaces

    ''' <summary>
    ''' Every save handler must be a Sub taking one SaveArgument.
    ''' </summary>
    Public Delegate Sub SaveHandler(args As SaveArgument)

End Namespace
