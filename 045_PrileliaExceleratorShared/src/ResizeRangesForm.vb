' Hosts ResizeRangesUC in a validating button form and focuses the row-count text box after the
' base initialisation.
Imports Prilelia.Excelerator.UI

Namespace Prilelia.Excelerator.Shared

    Public Class ResizeRangesForm
        Inherits ButtonFormWithValidation(Of ResizeRangesUC)


        Protected Overrides Sub InitForm()
            MyBase.InitForm()
            UserControlToShow.TxtResizeRows.Focus()
        End Sub

    End Class

End Namespace
