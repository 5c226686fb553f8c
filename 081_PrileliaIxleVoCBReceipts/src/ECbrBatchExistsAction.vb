''' <summary>
''' Names three choices, by member name overwrite, append or cancel, for when a batch already
''' exists.
''' </summary>
Public Enum ECbrBatchExistsAction

    ECbrbeOverwrite
    ECbrbeAppend
    ECbrbeCancel

End Enum
