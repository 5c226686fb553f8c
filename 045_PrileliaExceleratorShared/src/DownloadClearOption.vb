Namespace Prilelia.Excelerator.Shared
''' <summary>
''' Values are numbered from zero in declaration order, so ClearAll is 0.
''' </summary>
Public Enum DownloadClearOption
    ClearAll
    Append
    AppendFromCurrent
End Enum
End Namespace
