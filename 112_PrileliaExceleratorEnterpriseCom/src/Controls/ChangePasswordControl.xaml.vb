' Collects the old, new and confirm passwords and checks that the new and confirm values match. It
' then closes the Windows Forms form that hosts it. IsOk records whether Change closed the form
' with matching passwords, and the hosting form reads IsOk once the dialog ends.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media

Namespace Controls
Public Class ChangePasswordControl

    Private _isOk As Boolean

    Public ReadOnly Property OldPassword As String
        Get
            Return txtOldPassword.Password
        End Get

    End Property

    Public ReadOnly Property NewPassword As String
        Get
            Return txtNewPassword.Password
        End Get
    End Property

    Public ReadOnly Property IsOk As Boolean
        Get
            Return _isOk
        End Get
    End Property

    ''' <summary>
    ''' Runs only when the confirm box loses focus, and both warning texts are shown or hidden
    ''' together.
    ''' </summary>
    Private Sub PasswordLostFocus(sender As Object, e As RoutedEventArgs) Handles txtConfrimPassword.LostFocus
        If Not Validate() Then
            txtVal1.Visibility = Windows.Visibility.Visible
            txtVal2.Visibility = Windows.Visibility.Visible
        Else
            txtVal1.Visibility = Windows.Visibility.Collapsed
            txtVal2.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Private Function Validate() As Boolean
        ' The comparison is exact and case-sensitive, and two empty boxes count as a match.
        Return txtNewPassword.Password.Equals(txtConfrimPassword.Password)
    End Function


    Private Sub ButtonClickHandler(sender As Object, e As RoutedEventArgs) Handles btnSave.Click, btnClose.Click
        ' The buttons are told apart by their Content text, so if the save button's caption is
        ' changed it takes the cancel branch.
        If DirectCast(sender, System.Windows.Controls.Button).Content = "Change" Then
            If Not Validate() Then
                Prilelia.Excelerator.Forms.CustomMessage.ShowMessage("New password and confirm password does not match. Please enter again.", _
                                                "Password mismatch...", MessageBoxIcon.None, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                ' On a mismatch the form stays open and IsOk keeps its previous value.
                Return
            End If
            _isOk = True
        Else
            ' Any other button cancels and clears the old and new boxes, but not the confirm box.
            _isOk = False
            txtNewPassword.Password = String.Empty
            txtOldPassword.Password = String.Empty
        End If

        ' Gets the window handle of the WPF visual and maps it to the Windows Forms control that
        ' contains it, then closes that control's form.
        Dim hwnd As IntPtr = DirectCast(PresentationSource.FromVisual(DirectCast(sender, Visual)), _
            System.Windows.Interop.HwndSource).Handle
        System.Windows.Forms.Control.FromChildHandle(hwnd).FindForm.Close()
    End Sub

End Class
End Namespace
