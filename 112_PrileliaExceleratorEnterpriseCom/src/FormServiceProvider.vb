' Lets a view model close the Windows Forms form hosting it.
Imports System.Windows.Forms

Public Class FormServiceProvider
    Private _form As Form

    Public Sub New(form As Form)
        _form = form

    End Sub

    Public Sub Close()

        _form.Close()

    End Sub

End Class
