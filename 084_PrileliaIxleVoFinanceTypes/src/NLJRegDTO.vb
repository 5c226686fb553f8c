''' <summary>
''' A journal number with its status and description, all as strings.
''' </summary>
Public Class NLJRegDTO

    Public Property JournalNo As String
    Public Property Status As String
    Public Property Description As String


End Class
