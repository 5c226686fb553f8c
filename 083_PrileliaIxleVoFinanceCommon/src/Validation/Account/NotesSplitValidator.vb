' Turns a non-blank SingleNoteText into Notes lines of at most 70 characters each through
' NotesUtils.SplitNotes, replacing any existing Notes, and always passes.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Common.Validation.Account.Utility

Namespace Validation.Account
    Public Class NotesSplitValidator(Of T As {AccountBaseDTO}) : Inherits MasterDTOValidatorBase(Of T)

        Protected Overrides Function InternalValidate(objectToValidate As T) As Boolean
            If Not String.IsNullOrWhiteSpace(objectToValidate.SingleNoteText) Then
                ' Blank or whitespace text leaves Notes unchanged. The account code is trimmed
                ' into every line.
                objectToValidate.Notes = NotesUtils.SplitNotes(objectToValidate.SingleNoteText, objectToValidate.AccountCode, "n"c, 70)
            End If
            Return True
        End Function

        Protected Overrides ReadOnly Property PropertiesValidated As List(Of String) =
            {"SingleNoteText"}.ToList
    End Class
End Namespace
