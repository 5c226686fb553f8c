''' <summary>
''' Option bag whose Groups list starts empty, so callers can add to it directly.
''' </summary>
Public Class DownloadOptions

    Public Property Groups As List(Of String) = New List(Of String)

End Class
