''' <summary>
''' Plain property holder for a dispute: a code, a dispute date, five numbered comment lines and one
''' further Comment.
''' </summary>
Public Class DisputeDetailDTO

    Public Property Code() As String
    Public Property DisputeDate() As Date
    Public Property Comment1() As String
    Public Property Comment2() As String
    Public Property Comment3() As String
    Public Property Comment4() As String
    Public Property Comment5() As String
    Public Property Comment() As String

End Class
