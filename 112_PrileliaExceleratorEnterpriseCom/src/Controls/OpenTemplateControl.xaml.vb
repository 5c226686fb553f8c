' Lets the user pick an application in a combo box and then one of its templates in a grid, and
' passes both to a callback supplied by the caller. On load the combo box is filled from
' ApplicationDetails and its first entry is selected. That selection runs the handler that fills
' the grid with that application's templates. OK, or a double-click on a grid row, runs OkCallback
' and closes the hosting form; Cancel only closes it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Prilelia.Excelerator.Enterprise.Common.Forms
Imports Prilelia.Enterprise.Types.Core
Imports Prilelia.Excelerator.Forms

Namespace Controls
Partial Public Class OpenTemplateControl

    ''' <summary>
    ''' The caller sets this before the control loads; it is read only in the Loaded handler.
    ''' </summary>
    Private _applicationDetails As List(Of ApplicationDetail)
    Private _okHandler As OKHandler

    Public Property ApplicationDetails() As List(Of ApplicationDetail)
        Get
            Return _applicationDetails
        End Get
        Set(value As List(Of ApplicationDetail))
            _applicationDetails = value
        End Set
    End Property

    ''' <summary>
    ''' May be left as Nothing, in which case OK closes the form without reporting anything.
    ''' </summary>
    Friend Property OkCallback() As OKHandler
        Get
            Return _okHandler
        End Get
        Set(value As OKHandler)
            _okHandler = value
        End Set
    End Property


    Private Sub OpenTemplateLoaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        cboExcelerators.ItemsSource = ApplicationDetails
        ' If the list is null or empty, nothing is selected and the template grid stays empty.
        If ApplicationDetails IsNot Nothing AndAlso ApplicationDetails.Count > 0 Then
            cboExcelerators.SelectedIndex = 0
        End If
    End Sub

    Private Sub CboExceleratorsSelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboExcelerators.SelectionChanged
        ' The grid is cleared first so it does not keep showing the previous application's
        ' templates when the new one has no ApplicationTemplate.
        dgTemplates.ItemsSource = Nothing
        Dim detail As ApplicationDetail = DirectCast(cboExcelerators.SelectedItem, ApplicationDetail)
        If detail IsNot Nothing AndAlso detail.ApplicationTemplate IsNot Nothing Then
            dgTemplates.ItemsSource = detail.ApplicationTemplate.Templates
        End If
    End Sub

    Private Sub CancelClick(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Dim hwnd As IntPtr = DirectCast(PresentationSource.FromVisual(DirectCast(sender, Visual)), _
           System.Windows.Interop.HwndSource).Handle
        System.Windows.Forms.Control.FromChildHandle(hwnd).FindForm.Close()
    End Sub

    Private Sub buttonHandler(sender As Object, e As RoutedEventArgs) Handles btnOk.Click, btnCancel.Click
        Dim clickedButton As System.Windows.Controls.Button = DirectCast(sender, System.Windows.Controls.Button)
        ' Buttons are told apart by name, and any button other than btnOk skips the callback and
        ' only closes the form.
        If clickedButton.Name = "btnOk" Then
            If dgTemplates.SelectedItem Is Nothing Then
                CustomMessage.ShowMessage("Please select template from list.", "Template...",
                                          MessageBoxIcon.Exclamation, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                ' With no template selected a message is shown and the form stays open.
                Return
            End If
            If OkCallback IsNot Nothing Then
                ' The callback runs before the form closes and receives the chosen application and
                ' the chosen template.
                OkCallback.Invoke(DirectCast(cboExcelerators.SelectedItem, ApplicationDetail),
                                  DirectCast(dgTemplates.SelectedItem, TemplateDTO))
            End If
        End If
        Dim hwnd As IntPtr = DirectCast(PresentationSource.FromVisual(DirectCast(sender, Visual)), _
            System.Windows.Interop.HwndSource).Handle
        System.Windows.Forms.Control.FromChildHandle(hwnd).FindForm.Close()
    End Sub

    Private Sub DataGridMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles dgTemplates.MouseDoubleClick
        ' A SelectedIndex of -1 means no row is selected, so a double-click with nothing selected
        ' does nothing. Otherwise the OK path runs with btnOk as the sender, so the name check and
        ' the form lookup both go through btnOk.
        If dgTemplates.SelectedIndex = -1 Then Return
        buttonHandler(btnOk, Nothing)
    End Sub

    Private Sub TemplatesSelectionChanged(sender As Object, e As C1.WPF.DataGrid.DataGridSelectionChangedEventArgs) Handles dgTemplates.SelectionChanged
        ' OK is enabled only while a row is selected, which matches the check in buttonHandler.
        btnOk.IsEnabled = dgTemplates.SelectedItem IsNot Nothing
    End Sub

    ''' <summary>
    ''' The signature OkCallback must match: the selected application first, then the selected
    ''' template.
    ''' </summary>
    Friend Delegate Sub OKHandler(selectedItem As ApplicationDetail, templateDto As TemplateDTO)
End Class
End Namespace
