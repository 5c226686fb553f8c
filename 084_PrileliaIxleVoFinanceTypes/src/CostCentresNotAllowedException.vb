''' <summary>
''' Signals that a cost centre was given where only account codes are accepted.
''' </summary>
Public Class CostCentresNotAllowedException
    Inherits Exception

    Public Sub New()

        MyBase.New("Cost centres are not in use so only use account codes, not cost centres")
    End Sub

End Class
