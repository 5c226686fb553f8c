' Date browse that shows a date picker and writes the picked date through SpreadsheetIOAPI at
' Index of CurrentRange.
Imports Prilelia.Excelerator.[Shared].Forms

Namespace Prilelia.Excelerator.[Shared].BrowseCore
    Public Class DateBrowse
        Inherits BrowseBase

        Public Overrides Sub DisplayBrowse()
            ' Fast entry with text that IsDate accepts skips the dialog, so nothing is written
            ' here.
            If (Not IsFastEntry) OrElse (Not IsDate(EnteredValue)) Then
                Dim frm As New DateSelectionForm
                If frm.ShowDateSelection() AndAlso frm.IsOk Then
                    SpreadsheetIOAPI.PutValue(Index, CurrentRange, frm.SelectedDate)
                End If
            End If
        End Sub

    End Class
End Namespace
