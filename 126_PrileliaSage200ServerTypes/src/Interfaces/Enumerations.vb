Namespace Interfaces

    ''' <summary>
    ''' Tells cleanup code whether it runs after a save, a validation or an exception, or once a
    ''' saved record is marked clean again.
    ''' </summary>
    Public Enum CleanupType
        Save
        Validate
        [Exception]
        ' After a saved record has been marked clean again.
        AfterSetDirtytFalse
    End Enum

    ''' <summary>
    ''' Chooses what happens to a document that has no valid lines.
    ''' </summary>
    Public Enum NoValidLinesAction
        ThrowError
        IgnoreIt
        SaveIt

        ' The same actions under the names that the order code uses.
        Cancel = ThrowError
        Ignore = IgnoreIt
        Skip = IgnoreIt
    End Enum

End Namespace
