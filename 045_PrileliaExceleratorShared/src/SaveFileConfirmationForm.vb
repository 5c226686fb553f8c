' Shows a modal save confirmation that is seeded with a file path and name. It reports whether the
' user chose OK, together with the view model's path and name as they stand after the dialog
' closes.
Imports Prilelia.Excelerator.Shared.UserControls
Imports Prilelia.Excelerator.UI
Imports Prilelia.Wpf.Enums
Imports Prilelia.Wpf.ViewModels

Namespace Prilelia.Excelerator.Shared
    Public Class SaveFileConfirmationForm
        Inherits ButtonFormWithValidation(Of FileSaveConfirmation)

        Private Property _fileSaveConfirmation As New FileSaveConfirmation
        Public Sub New(filePath As String, fileName As String)
            MyBase.ViewModel = New FileSaveConfirmationVM() With {.FileName = fileName,
                                                                    .FilePath = filePath
                                                                    }
        End Sub

        ''' <summary>
        ''' Casts the base ViewModel to FileSaveConfirmationVM so ShowForm can read its result and
        ''' file fields.
        ''' </summary>
        Private Function VM() As FileSaveConfirmationVM
            Return VMAsType(Of FileSaveConfirmationVM)(MyBase.ViewModel)
        End Function

        Public Function ShowForm() As (Boolean, String, String)

            ' ShowDialog blocks until the dialog closes, so the values below are read only after
            ' the user has finished.
            MyBase.ShowDialog()

            ' Any result other than OK, such as cancelling or closing the window, yields False.
            Dim confirmationResult = If(VM.Result = MessageBoxWindowResult.OK, True, False)

            Return (confirmationResult, VM.FilePath, VM.FileName)

        End Function
    End Class
End Namespace
