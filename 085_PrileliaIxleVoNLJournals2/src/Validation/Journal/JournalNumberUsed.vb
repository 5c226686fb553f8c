' Looks up the journal's item number to mark the journal as new or existing, and sets how an
' existing record is to be handled.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.Journal
    Public Class JournalNumberUsed : Inherits JournalValidator
        Public Property NominalJournalDAO As INominalJournalDAO
        Dim _dto As NLJournalDTO

        Protected Overrides Function InternalValidate(ByVal nlJournalDTO As NLJournalDTO) As Boolean
            With nlJournalDTO
                ' Both flags are reset on every run, so a journal with no item number, or with an
                ' unused one, ends up new with NoChange.
                .RecordExistsAction = Common.Types.RecordExistsAction.NoChange
                .IsNew = True   'Setting default for IsNew property
                If Not String.IsNullOrWhiteSpace(.ItemNo) Then
                    If NominalJournalDAO.Exist(.ItemNo) Then
                        .IsNew = False
                        ' If the JournalNumberUsed warning is ignored, the existing journal is set
                        ' to Update. Otherwise validation fails and IsNew stays False.
                        If Not MyBase.IgnoreWarning(nlJournalDTO, "JournalNumberUsed", .ItemNo) Then
                            Return False
                        Else
                            .RecordExistsAction = Common.Types.RecordExistsAction.Update
                        End If
                    End If
                End If
            End With
            Return True
        End Function
    End Class
End Namespace
