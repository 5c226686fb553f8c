' Marks a range as None (0, the default), IsDownloadOnly (1) or IsControlRange (2).
Namespace Prilelia.Excelerator.MetaData
Public Enum ExcelSpecialProperties
    None
    IsDownloadOnly
    IsControlRange
End Enum
End Namespace
