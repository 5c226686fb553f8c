' Checks a new journal's item number against the journal registry held by NLJRegDAO. A registered
' number marks the journal as not new. A U-status entry is then reused by setting
' RecordExistsAction to update the existing record, subject to the JournalNumberUsed warning. Any
' other status fails, with the registry description in the message.
Imports Prilelia.API.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.NLJournals2.DAO
Imports Prilelia.IxleVo.NLJournals2.operations

Namespace Validation.Journal
Public Class JournalNumberOnRegistry

    Inherits JournalValidator


    Public Property NLJRegDAO As INLJRegDAO
    Private _dto As NLJournalDTO

    Protected Overrides Function InternalValidate(nlJournalDTO As NLJournalDTO) As Boolean

        'Save the passed DTO in the local DTO variable for reference
        _dto = nlJournalDTO

        If Not String.IsNullOrWhiteSpace(nlJournalDTO.ItemNo) Then
            Dim nonExistedItem As NLJRegDTO = NLJRegDAO.GetData(nlJournalDTO.ItemNo)
            ' Blank numbers, numbers not on the registry, and journals already marked not new pass
            ' untouched.
            If nonExistedItem IsNot Nothing And nlJournalDTO.IsNew Then
                nlJournalDTO.IsNew = False
                If nonExistedItem.Status = "U" Then ' Unused on registry
                    If Not IgnoreWarning(nlJournalDTO, "JournalNumberUsed", nlJournalDTO.ItemNo) Then
                        Return False
                    End If
                    nlJournalDTO.RecordExistsAction = RecordExistsAction.UpdateExistingRecord
                Else
                    AddMessage("JournalNumberUsedWrongStatus", nlJournalDTO.ItemNo, nonExistedItem.Description)
                    Return False
                End If
            End If
        End If

        Return True
    End Function

End Class
End Namespace
