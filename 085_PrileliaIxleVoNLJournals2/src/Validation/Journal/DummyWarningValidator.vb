Imports Prilelia.API.Framework.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.Journal
    Public Class DummyWarningValidator : Inherits JournalValidator

        Protected Overrides Function InternalValidate(ByVal nlJournalDTO As NLJournalDTO) As Boolean
            ' Each journal passes through the DummyMessageID warning, and the result is the
            ' value of IgnoreWarning.
            Return IgnoreWarning(nlJournalDTO, "DummyMessageID")
        End Function

        Private Function ValidateIt(ByVal nlJournalDTO As NLJournalDTO) As DTOErrorMessage
            Return New DTOErrorMessage("DummyMessageID")
        End Function

    End Class
End Namespace
