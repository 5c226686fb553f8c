''' <summary>
''' Ok is 0, so an uninitialised LicenceStatus reads as Ok, not as an error.
''' </summary>
Public Enum LicenceStatus
    Ok = 0
    Warning = 1
    LicenceError = 2
End Enum
