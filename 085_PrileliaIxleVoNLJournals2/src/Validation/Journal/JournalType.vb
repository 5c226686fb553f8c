' Rejects a journal whose type number is negative; zero and any positive value pass.
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.Journal
    Public Class JournalType : Inherits JournalValidator

        Protected Overrides Function InternalValidate(ByVal nlJournalDTO As NLJournalDTO) As Boolean
            If nlJournalDTO.JournalType < 0 Then
                ' The failure message includes the offending type value.
                AddMessage("InvalidJournalType", nlJournalDTO.JournalType)
                Return False
            End If

            Return True

        End Function

    End Class
End Namespace
