' Displays the result of a save: counts of new, updated and deleted items plus a grid of rows,
' inside a Windows Forms form whose height it manages. Setting ResultList fills the grid and shows
' either the new and updated counts or the deleted count. On load the details grid is collapsed
' and the form is set to 150 high. Show Details adds 250 to that height and Hide Details takes it
' away.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Forms
Imports System.Windows.Media
Imports Prilelia.Sage200.Server.Types
Imports System.ComponentModel

Namespace Prilelia.Excelerator.Sage200.Shared.Controls
Public Class SavedResultControl

    Dim frm As Form

    Public Property ResultList As ResultList
        Get
            Return Me.grdDetails.ItemsSource
        End Get
        Set(value As ResultList)
            Me.grdDetails.ItemsSource = value
            If Not value Is Nothing Then
                ' Any row with an IsDelete value marks a delete run, which hides the new and
                ' updated panels; otherwise they show.
                Me.newPanel.Visibility = If((From c As ResultDTO In value Where c.IsDelete.HasValue).Any(), Visibility.Collapsed, Visibility.Visible)
                Me.txtNew.Text = value.NoOfNewCustomers
                Me.updatedPanel.Visibility = Me.newPanel.Visibility
                ' If any item was deleted, the updated count shows 0.
                Me.txtUpdated.Text = IIf(value.NoOfItemsDeleted > 0, 0, value.NoOfUpdatedCustomers)
                ' The deleted panel is shown exactly when the updated panel is hidden.
                Me.deletePanel.Visibility = If(Me.updatedPanel.Visibility = Visibility.Visible, Visibility.Collapsed, Visibility.Visible)
                Me.txtDeleted.Text = value.NoOfItemsDeleted

            End If
        End Set
    End Property

    Private Sub ButtonHander(ByVal sender As Object, e As System.Windows.RoutedEventArgs) Handles btnDetails.Click, btnOk.Click
        Dim btn As System.Windows.Controls.Button = CType(sender, System.Windows.Controls.Button)
        If sender.Equals(btnDetails) Then
            ' The toggle is driven by the caption text, which Loaded sets to "Show Details".
            Select Case btn.Content
                Case "Show Details"
                    Me.frm.Height += 250
                    Me.contentDetails.Visibility = Visibility.Visible
                    btn.Content = "Hide Details"
                Case "Hide Details"
                    Me.contentDetails.Visibility = Visibility.Collapsed
                    btn.Content = "Show Details"
                    Me.frm.Height -= 250
            End Select
        Else
            Me.frm.Close()
        End If

    End Sub

    Private Sub SavedResultControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.grdDetails.Columns.Item(2).SortDirection = ListSortDirection.Ascending
        Me.btnDetails.Content = "Show Details"

        Dim window As System.Windows.Forms.Control = System.Windows.Forms.Control.FromChildHandle(CType(PresentationSource.FromVisual(CType(sender, Visual)), System.Windows.Interop.HwndSource).Handle)
        Me.contentDetails.Visibility = Visibility.Collapsed
        ' frm is set only here, so both buttons depend on Loaded having run.
        frm = window.FindForm
        frm.Height = 150

    End Sub

End Class
End Namespace
