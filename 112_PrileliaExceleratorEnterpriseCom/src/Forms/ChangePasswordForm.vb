' Shows ChangePasswordControl in a modal form and passes on its passwords and its IsOk result.
Imports System.ComponentModel

Namespace Forms
Public Class ChangePasswordForm

    Public ReadOnly Property NewPassword As String
        Get
            Return ChangePasswordControl1.NewPassword
        End Get
    End Property

    Public ReadOnly Property OldPassword As String
        Get
            Return ChangePasswordControl1.OldPassword
        End Get
    End Property


    Public Function ShowChangePassword() As Boolean
        lblTitle.Text = "Change password"
        ' ShowDialog blocks until the control closes the form, so IsOk already reflects the user's
        ' choice.
        ShowDialog()
        Return ChangePasswordControl1.IsOk
    End Function
End Class
End Namespace
