' Adds to the FullRangeName lookups of IRangeNames a request to use sheet-level range names and a
' flag saying whether they are in use.
Imports Prilelia.Excelerator.Interfaces

Namespace Prilelia.Excelerator.ExcelInterface
Public Interface IExcelRangeNames
    Inherits IRangeNames

#Region " Public Properties "

    Property UseSheetRangeNames As Boolean
    Property UsingSheetRangeNames As Boolean

#End Region ' Public Properties

End Interface
End Namespace
