Namespace Prilelia.Excelerator.Shared.BrowseCore
''' <summary>
'''   Download clear options.
'''   This is related to the way returned browse results are inserted (or not) into the sheet 
'''   they have been initiated from.
''' </summary>
Public Enum DownloadClearOption

    ''' <summary>
    ''' Each member selects how browse results are written back to the sheet.
    ''' </summary>
    ClearAll
    Append
    AppendFromCurrent

End Enum
End Namespace
