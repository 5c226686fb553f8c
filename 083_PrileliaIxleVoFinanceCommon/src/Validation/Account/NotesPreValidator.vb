' Fails an account that has both Notes and SingleNoteText set, the two forms that
' NotesSplitValidator and NotesMergeValidator convert between. One of them alone, or neither,
' passes.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.Account
    Public Class NotesPreValidator(Of T As {AccountBaseDTO}) : Inherits MasterDTOValidatorBase(Of T)

        Protected Overrides Function InternalValidate(objectToValidate As T) As Boolean
            If objectToValidate.Notes IsNot Nothing And objectToValidate.SingleNoteText IsNot Nothing Then
                Me.AddMessage("AccountNotesAndSingleNote")
                Return False
            Else
                Return True
            End If

        End Function


    End Class
End Namespace
