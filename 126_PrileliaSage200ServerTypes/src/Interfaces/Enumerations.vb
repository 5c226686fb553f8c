Namespace Interfaces

    ''' <summary>
    ''' Tells cleanup code whether it runs after a save, a validation or an exception.
    ''' </summary>
    Public Enum CleanupType
        Save
        Validate
        [Exception]
    End Enum

    ''' <summary>
    ''' Chooses what happens to a document that has no valid lines.
    ''' </summary>
    Public Enum NoValidLinesAction
        ThrowError
        IgnoreIt
        SaveIt
    End Enum

End Namespace
