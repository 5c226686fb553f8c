Imports Prilelia.IxleVo.Finance.Types.BudgetActuals

''' <summary>
''' One line of an analysis sheet: the transaction as it was, as it is to be, and the amount by
''' which it is adjusted.
''' </summary>
Public Class Adjustments
    Public Property OriginalTransaction As TransactionDTO
    Public Property NewTransaction As TransactionDTO
    Public Property Adjustment As Double

    Public Sub ClearDetails()
        OriginalTransaction = Nothing
        NewTransaction = New TransactionDTO()
        Adjustment = 0
    End Sub

    ''' <summary>Copies every readable and writable property of one transaction onto another.</summary>
    Public Shared Sub Copy(source As TransactionDTO, target As TransactionDTO)
        If source Is Nothing OrElse target Is Nothing Then Return
        For Each prop In GetType(TransactionDTO).GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0)
            prop.SetValue(target, prop.GetValue(source))
        Next
    End Sub
End Class
