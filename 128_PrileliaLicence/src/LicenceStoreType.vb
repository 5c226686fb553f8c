''' <summary>
''' Kinds of licence store; the file-based store reports Standard.
''' </summary>
Public Enum LicenceStoreType
    Standard
    Enterprise
    API
End Enum
