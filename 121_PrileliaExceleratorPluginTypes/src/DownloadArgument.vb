''' <summary>
''' Mutable argument for both IDownload events, holding input Parameters, a Cancel flag and an
''' untyped Result.
''' </summary>
Public Class DownloadArgument


    Public Property Parameters() As IEnumerable
    Public Property Cancel() As Boolean
    Public Property Result() As IEnumerable
End Class
