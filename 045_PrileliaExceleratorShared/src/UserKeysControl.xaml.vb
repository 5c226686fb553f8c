' Shows application keys in a grid where only user-scoped rows are editable, and each row shows a
' checkbox for Bool values or a text box otherwise. The grid's source can be replaced through
' ApplicationKeys or SetDataSource.
Imports System.Windows
Imports Prilelia.Excelerator.Configuration

Namespace Prilelia.Excelerator.[Shared]
Partial Public Class UserKeysControl

    Public Property ApplicationKeys As ApplicationKeys
        Get
            Return dgKeys.ItemsSource
        End Get
        Set(value As ApplicationKeys)
            ' Clearing first forces the grid to rebind even when the same collection is assigned
            ' again.
            dgKeys.ItemsSource = Nothing
            dgKeys.ItemsSource = value
        End Set
    End Property

    Friend Sub SetDataSource(applicationSection As ApplicationOptionsSection)
        If dgKeys.ItemsSource IsNot Nothing Then
            dgKeys.ItemsSource = Nothing
            dgKeys.Refresh(False, True, True, True, True)
        End If

        dgKeys.ItemsSource = applicationSection.Keys
    End Sub

    Private Sub dgKeys_LoadedRowPresenter(sender As Object, e As C1.WPF.DataGrid.DataGridRowEventArgs) Handles dgKeys.LoadedRowPresenter
        Dim appElement As ApplicationElement = e.Row.DataItem
        ' Rows of any scope other than User are shown disabled.
        e.Row.Presenter.IsEnabled = appElement.Scope = OptionScopeEnum.User
    End Sub

    Private Sub OnTextBoxLoaded(sender As Object, e As RoutedEventArgs)
        ' Paired with OnCheckBoxLoaded so exactly one of the two editors stays visible per row.
        If CType(sender, System.Windows.Controls.TextBox).DataContext.ValueType = Prilelia.Excelerator.Types.Configuration.OptionValueType.Bool Then
            CType(sender, System.Windows.Controls.TextBox).Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Sub OnCheckBoxLoaded(sender As Object, e As RoutedEventArgs)
        If CType(sender, System.Windows.Controls.CheckBox).DataContext.ValueType <> Prilelia.Excelerator.Types.Configuration.OptionValueType.Bool Then
            CType(sender, System.Windows.Controls.CheckBox).Visibility = Visibility.Collapsed
        End If
    End Sub
End Class
End Namespace
