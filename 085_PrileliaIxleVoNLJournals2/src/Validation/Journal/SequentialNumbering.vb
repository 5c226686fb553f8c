' Rejects a new journal that brings its own item number while the NLSEQJRN setting is on, unless
' its action indicator is STD.
Imports Prilelia.IxleVo.Finance.Types.GL


Namespace Validation.Journal
    Public Class SequentialNumbering : Inherits JournalValidator

        Protected Overrides Function InternalValidate(ByVal journalDTO As NLJournalDTO) As Boolean
            With journalDTO
                ' IsNew is set by JournalNumberUsed, which runs earlier in the journal group.
                If (SageConfig.GetBool("NLSEQJRN") AndAlso Not String.IsNullOrWhiteSpace(.ItemNo) AndAlso _
                .IsNew AndAlso .ActionIndicator <> "STD") Then
                    AddMessage("SequentialJournalNumbersMandatory", .ItemNo)
                    Return False
                End If
            End With
            Return True

        End Function

    End Class
End Namespace
