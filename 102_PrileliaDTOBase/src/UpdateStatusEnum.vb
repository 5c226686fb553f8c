''' <summary>
''' Update states: Awaiting, Valid, Invalid, Saved and Deleted.
''' </summary>
Public Enum UpdateStatusEnum
    Awaiting
    Valid
    Invalid
    Saved
    Deleted
End Enum
