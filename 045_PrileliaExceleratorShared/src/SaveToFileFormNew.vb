' A save-to-file dialog form that takes a ready-made view model from its caller.
Imports Prilelia.Excelerator.Shared.UserControls
Imports Prilelia.Excelerator.UI
Imports Prilelia.Wpf

Namespace Prilelia.Excelerator.Shared

    Public Class SaveToFileFormNew
        Inherits ButtonFormWithValidation(Of SaveFileOption)


        Sub New(vm As FileSaveOptionsVM)
            MyBase.New()
            MyBase.ViewModel = vm
        End Sub


    End Class

End Namespace
