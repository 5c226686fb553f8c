' Carries browse results: a handled flag, a start index and selected rows, each a string-keyed
' dictionary; download results also carry a clear option.
Imports Prilelia.Excelerator.Shared.BrowseCore

Namespace Prilelia.Excelerator.Sage200.Shared.Browse
Public Class BrowseResultArgs

    Public Property IsHandled As Boolean
    Public Property StartIndex As Integer

    Public Property SelectedItems As List(Of Dictionary(Of String, Object))

End Class

Public Class DownloadResultArgs : Inherits BrowseResultArgs

    ''' <summary>
    ''' Nullable, so Nothing means no DownloadClearOption was chosen.
    ''' </summary>
    Public Property DownloadOptionSelected As DownloadClearOption?

End Class
End Namespace
