' Lets the user tick stock items in a grid and delete them through the stock API. On load it
' builds read-only Code, Name and Description columns, then fills the grid with ExtendedStockDTO
' wrappers around GetStockItems(InActiveProducts). OnCheckedChanged keeps the count label and the
' OK button in step with the ticked rows. OK asks for confirmation, deletes the ticked codes and
' reloads the grid, while Cancel closes the host form. StockAPI and InActiveProducts must be set
' before the control raises Loaded.
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Types
Imports Prilelia.Sage200.Server.Types
Imports System.Windows.Controls
Imports C1.WPF.DataGrid
Imports C1.WPF.DataGrid.Filters
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Server.Types.Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types.Stock
Imports Prilelia.Sage200.Finance.Types.Prilelia.Sage200.Types.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports System.Windows.Forms

Namespace Prilelia.Excelerator.Sage200.Stock.Controls
Public Class StocksToDeleteControl

  Public Delegate Function OkHandler(ByVal selectedItems As List(Of CustomerDTO)) As Boolean

  Public Property StockAPI As IStockAPI
  Public InActiveProducts As Boolean


  Dim _defaultBindProperties As List(Of String) = New List(Of String)
  Private _isOk As Boolean

  Public ReadOnly Property IsOk As Boolean
    Get
      Return _isOk
    End Get
  End Property

  Private Sub OnExit(sender As Object, e As EventArgs) Handles btnOk.Click, btnCancel.Click

    ' The OK and Cancel buttons share this handler, so the sender's name tells them apart.
    Me._isOk = TryCast(sender, System.Windows.Controls.Button).Name = "btnOk"

        If Me._isOk Then
            Dim resultRet = Wpf.CustomMessage.ShowMessage("Are you sure to delete selected stock(s)?", "Confirmation...", MessageBoxIcon.Question, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1)

            If resultRet = DialogResult.No Then
                Exit Sub
            End If
      ' ItemsSource is the List(Of ExtendedStockDTO) assigned in BoundGrid, so the cast relies on
      ' the grid having been loaded.
      Dim filteredList As List(Of ExtendedStockDTO) = CType(grdItems.ItemsSource, List(Of ExtendedStockDTO)).Where(Function(stock) stock.IsSelected = True).ToList()

      If filteredList.Count > 0 Then
        Try
            StockAPI.Delete(filteredList.Select(
                    Function(v) v.Code).ToList)

                    ' Reloading from StockAPI drops the deleted rows and builds fresh wrappers, so
                    ' every selection is cleared.
                    Me.BoundGrid()

          grdItems.Refresh(False, True, True, True, True)

          Wpf.CustomMessage.ShowMessage("Delete successful.", "Successful...", MessageBoxIcon.Information, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
          ' Because the rows were just rebuilt, this recount is 0. For example, 3 ticked items are
          ' deleted and the label then reads 0.
          numberOfCustomersSelected.Text = "Number of selected stock item(s) : " & CType(grdItems.ItemsSource, List(Of ExtendedStockDTO)).Where(Function(stock) stock.IsSelected = True).Count()
        Catch ex As Exception
          Wpf.CustomMessage.ShowMessage(ex.Message, "Error on deleting...", MessageBoxIcon.Error, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
        End Try
      Else
        Wpf.CustomMessage.ShowMessage("Please select stock(s) to delete.", "Select...", MessageBoxIcon.Information, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
        Exit Sub
      End If
    Else
      ' Gets the Win32 window hosting this WPF button, maps its handle to the Windows Forms
      ' control that contains it, and closes that control's form.
      System.Windows.Forms.Control.FromChildHandle(CType(System.Windows.PresentationSource.FromVisual((CType(sender, System.Windows.Media.Visual))), System.Windows.Interop.HwndSource).Handle).FindForm.Close()
      Exit Sub
    End If
  End Sub

  ''' <summary>
  ''' Recounts ticked rows on each change: with 2 ticked the label shows 2 and OK is enabled, and
  ''' with 0 OK is disabled.
  ''' </summary>
  Private Sub OnCheckedChanged(sender As Object, e As System.Windows.RoutedEventArgs)
    Dim selectedList As List(Of ExtendedStockDTO) = CType(grdItems.ItemsSource, List(Of ExtendedStockDTO))
    Dim selectedCount = selectedList.Where(Function(stock) stock.IsSelected = True).Count()
    numberOfCustomersSelected.Text = "Number of selected stock item(s) : " & selectedCount
    btnOk.IsEnabled = selectedCount > 0
  End Sub

  Private Sub BoundGrid()

    ' Clears the grid before attaching the newly fetched list.
    Me.grdItems.ItemsSource = Nothing
    Me.grdItems.ItemsSource = StockAPI.GetStockItems(InActiveProducts).Select(Function(s) New ExtendedStockDTO(s)).ToList()

  End Sub


  Private Sub OnLoaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    Me.SetInternalBinding()
    ' Columns are added before the data is bound. OK stays disabled until OnCheckedChanged sees at
    ' least one ticked row.
    Me.BoundGrid()

    btnOk.IsEnabled = False
  End Sub

  Private Sub SetDisplayProperties()
    For Each item In Me._defaultBindProperties
      Dim newCol As New C1.WPF.DataGrid.DataGridTextColumn
      ' Formatting "{0}" yields the name itself, so each column binds, sorts and filters on the
      ' ExtendedStockDTO property of that name.
      newCol.Binding = New System.Windows.Data.Binding(String.Format("{0}", item))
      newCol.SortMemberPath = item
      newCol.FilterMemberPath = item
      newCol.Header = item
      newCol.IsReadOnly = True
      grdItems.Columns.Add(newCol)
    Next
  End Sub

  Sub SetInternalBinding()
    _defaultBindProperties.Add("Code")
    _defaultBindProperties.Add("Name")
    _defaultBindProperties.Add("Description")
    Me.SetDisplayProperties()
  End Sub

  Private Sub OnFilterTextChanged(sender As Object, e As TextChangedEventArgs)
    ' Applies the text box contents as a full-text filter across the grid's rows.
    C1FullTextSearchBehavior.GetFullTextSearchBehavior(grdItems).Filter = filterTextBox.Text
  End Sub

End Class


End Namespace
