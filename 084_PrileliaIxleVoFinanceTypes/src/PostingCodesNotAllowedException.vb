''' <summary>
''' Exception whose fixed message says to use account codes rather than posting codes when cost
''' centres are not in use.
''' </summary>
Public Class PostingCodesNotAllowedException
    Inherits Exception

    Public Sub New()
        MyBase.New("Cost centres are not in use so only use account codes, not posting codes")
    End Sub

End Class
