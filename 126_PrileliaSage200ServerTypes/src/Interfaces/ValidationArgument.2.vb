Namespace Interfaces

    ''' <summary>
    ''' Every validation handler must be a Sub taking one ValidationArgument.
    ''' </summary>
    Public Delegate Sub ValidationHandler(args As ValidationArgument)
End Namespace
