' Two validating button dialogs that both host CopySheetUC. After the base initialisation runs,
' each one puts the focus in the sheet-name text box.
Imports Prilelia.Excelerator.UI

Namespace Prilelia.Excelerator.Shared

    Public Class RenameSheetForm
        Inherits ButtonFormWithValidation(Of CopySheetUC)


        Protected Overrides Sub InitForm()
            MyBase.InitForm()
            UserControlToShow.TxtSheetName.Focus()
        End Sub

    End Class


    Public Class CopySheetForm
        Inherits ButtonFormWithValidation(Of CopySheetUC)


        Protected Overrides Sub InitForm()
            MyBase.InitForm()
            UserControlToShow.TxtSheetName.Focus()
        End Sub

    End Class


End Namespace
