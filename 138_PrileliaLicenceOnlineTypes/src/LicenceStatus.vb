''' <summary>
''' Ok is 0, so an uninitialised LicenceStatus reads as Ok, not as an error.
''' The summarisers of each licence type name the same three states in their own words; those
''' names share the values below (Valid/Licensed = Ok, LicensedWithWarning = Warning, and
''' Error/Invalid/Unlicensed/NoLicence = LicenceError), so every caller sees one status.
''' </summary>
Public Enum LicenceStatus
    Ok = 0
    Warning = 1
    LicenceError = 2
    Valid = Ok
    Licensed = Ok
    LicensedWithWarning = Warning
    [Error] = LicenceError
    Invalid = LicenceError
    Unlicensed = LicenceError
    NoLicence = LicenceError
End Enum
