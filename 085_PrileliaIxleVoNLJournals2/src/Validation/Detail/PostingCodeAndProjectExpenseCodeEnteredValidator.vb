' Rejects a journal detail line that carries a nominal code together with a project code or an
' ExpRevCode.
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.Detail
    Public Class PostingCodeAndProjectExpenseCodeEnteredValidator
        Inherits JournalDetailValidator

        Protected Overrides Function InternalValidate(ByVal objectToValidate As NLJournalDetailDTO) As Boolean
            ' Whitespace-only values count as not entered, so a line holding only one kind of code
            ' passes.
            If Not String.IsNullOrWhiteSpace(objectToValidate.NominalCode) AndAlso
                (Not String.IsNullOrWhiteSpace(objectToValidate.ProjectCode) OrElse
                    Not String.IsNullOrWhiteSpace(objectToValidate.ExpRevCode)) Then

                AddMessage("PostCodeAndProjectExpenseCodeEnteredEception")
                Return False
            End If
            Return True
        End Function
    End Class
End Namespace
