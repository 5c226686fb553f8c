' Reuses the copy-sheet view model's non-blank name check and OK command, and only changes the
' wording for renaming the active sheet.
Namespace Prilelia.Excelerator.Shared

    Public Class RenameSheetViewModel
        Inherits CopySheetViewModel


#Region "Constructor"

        Public Sub New()

            MyBase.New()
            ' Assigned after MyBase.New, these values replace the base defaults and raise change
            ' notifications.
            LabelContent = "Enter the new name for the current active worksheet"
            SheetNameTooltipText = "Enter the new name for the current active worksheet.  All ranges will be renamed"
        End Sub

#End Region


    End Class

End Namespace
