''' <summary>
''' Analysis codes inherited from AnalysisCodesDTO, tied to a journal, line and page.
''' </summary>
Public Class NLAnalDTO
    Inherits Financial.AnalysisCodesDTO

    Public Property Journal As String
    Public Property Line As Integer
    Public Property PageNo As Integer

End Class
