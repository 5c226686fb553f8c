' Lets the user pick a supplier and delete selected stock item price list entries for that
' supplier. On load, the item grid gets six fixed read-only columns and the supplier dropdown grid
' is filled from the API; typing in the supplier box opens the dropdown and filters it. Choosing a
' supplier records its account reference and loads that supplier's items as tick-box rows, and
' ticking rows keeps the counter and the OK button in step. OK confirms, deletes the ticked items
' through the API and reloads, while Cancel closes the hosting Windows Forms form.
Imports Prilelia.Excelerator.Shared.Types
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Interop
Imports System.Windows.Threading
Imports Prilelia.Sage200.Finance.Types.PriceList
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.PriceList
Imports Prilelia.DTO.Base
Imports C1.WPF.DataGrid
Imports Prilelia.Wpf
Imports C1.WPF


Namespace Prilelia.Excelerator.Sage200.SupplierPriceList.Controls
Public Class PriceListToDeleteControl

#Region " Properties member "

    ''' <summary>
    ''' Account reference of the supplier chosen in the dropdown. Both loading the item grid and the
    ''' delete request use it.
    ''' </summary>
    Private _SelectedSupplier As String
    Public Property SelectedSupplier As String
        Get
            Return _SelectedSupplier
        End Get
        Set(value As String)
            _SelectedSupplier = value
        End Set
    End Property
#End Region

#Region "Api member"


    ''' <summary>
    ''' Must be set before the control loads, because loading calls GetSuppliers on it straight
    ''' away.
    ''' </summary>
    Private _SupplierPriceListAPI As ISupplierPriceListAPI

    Public Property SupplierPriceListAPI() As ISupplierPriceListAPI
        Get
            Return _SupplierPriceListAPI
        End Get
        Set(value As ISupplierPriceListAPI)
            _SupplierPriceListAPI = value
        End Set
    End Property

#End Region

#Region "Private member"

    ''' <summary>
    ''' Names of the row properties shown as grid columns, filled by SetBinding and read by
    ''' SetDisplayProperties.
    ''' </summary>
    Private _defaultBindProperties As New List(Of String)
#End Region


#Region " IsOk Property "
    Private _isOk As Boolean
    Public ReadOnly Property IsOk() As Boolean
        Get
            Return _isOk
        End Get
    End Property
#End Region


#Region " OnExit event handler "
    Private Sub OnExit(sender As Object, e As EventArgs) Handles btnOk.Click, btnCancel.Click

        ' Both buttons share this handler, so the button's name decides the result: only btnOk
        ' sets IsOk to True.
        _isOk = CType(sender, System.Windows.Controls.Button).Name = "btnOk"
        ' Exit.

        If _isOk Then

            Dim result = CustomMessage.ShowMessage("Are you sure to delete selected Price List Items(s)?", "Confirmation...", System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxDefaultButton.Button1)

            ' Answering No returns without deleting or closing, and the ticks stay in place.
            If result = System.Windows.Forms.DialogResult.No Then
                Return
            End If

            ' Relies on ItemsSource being the List built by BoundGrid, since the cast fails for
            ' any other type.
            Dim listToDelete = CType(grdItems.ItemsSource, List(Of ExtendedstockItemSupplierDTO)).Where(Function(stockitemsupplier) stockitemsupplier.IsSelected).ToList()

            If listToDelete.Count() > 0 Then

                Try


                    ' Only stock codes and the supplier's account reference are sent. For example,
                    ' ticked rows with codes A and B become two StockItemFetchDTO entries under
                    ' the selected supplier.
                    Dim succeed = SupplierPriceListAPI.Delete(New SupplierStockItemsFetchDTO() With {
                            .StockOrSupplierStockCodes = listToDelete.Select(Function(c) New StockItemFetchDTO() With {.StockCode = c.StockItemCode}).ToList(),
                            .AccountReference = Me.SelectedSupplier})

                    If succeed Then

                        ' Reloading builds fresh wrappers whose IsSelected starts False, so the
                        ' count written below comes out as 0 after a successful delete.
                        BoundGrid()

                        grdItems.Refresh(False, True, True, True, True)

                        CustomMessage.ShowMessage("Delete successful.", "Successful...", System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1)

                        numberOfPriceListItemsSelected.Text = "Number of selected Price List Item(s) : " & CType(grdItems.ItemsSource, List(Of ExtendedstockItemSupplierDTO)).Where(Function(stockitemsupplier) stockitemsupplier.IsSelected).Count()
                    Else

                        CustomMessage.ShowMessage("Delete failed.", "Fail...", System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                    End If

                Catch ex As Exception

                    CustomMessage.ShowMessage(ex.Message, "Error on deleting...", System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1)

                End Try

            Else

                CustomMessage.ShowMessage("Please select Price List Item(s) to delete.", "Select...", System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                Return

            End If


        Else
            ' Close the window
            System.Windows.Forms.Control.FromChildHandle(CType(PresentationSource.FromVisual(CType(sender, System.Windows.Controls.Button)), HwndSource).Handle).FindForm().Close()
        End If

    End Sub
#End Region

#Region " OnCheckedChanged event handler "
    ''' <summary>
    ''' Recounts ticked rows across the whole list on each tick change. It updates the label and
    ''' enables OK only when at least one row is ticked.
    ''' </summary>
    Private Sub OnCheckedChanged(sender As Object, e As RoutedEventArgs)

        Dim count = CType(grdItems.ItemsSource, List(Of ExtendedstockItemSupplierDTO)).
                        Where(Function(stockitemsupplier) stockitemsupplier.IsSelected).
                        Count()
        numberOfPriceListItemsSelected.Text = "Number of selected price list item(s) : " & count
        btnOk.IsEnabled = (count > 0)

    End Sub
#End Region

#Region "Bound Grid Items"

    Private Sub BoundGrid()
        ' Each call fetches the selected supplier's items again and wraps each one in
        ' ExtendedstockItemSupplierDTO, so all ticks start cleared.
        Me.grdItems.ItemsSource = Nothing
        Me.grdItems.ItemsSource = SupplierPriceListAPI.GetSupplierStockItems(New SupplierStockItemsFetchDTO With {.AccountReference = SelectedSupplier}).StockItemSupplierList.Select(Function(c) New ExtendedstockItemSupplierDTO(c)).ToList()

    End Sub
    Private Sub BoundCombo()

        Me.grdSuppliers.ItemsSource = Nothing
        Me.grdSuppliers.ItemsSource = SupplierPriceListAPI.GetSuppliers()

    End Sub
#End Region

#Region " OnLoaded event handler "
    ''' <summary>
    ''' SetBinding runs before the supplier grid is filled, and OK stays disabled until a row is
    ''' ticked.
    ''' </summary>
    Private Sub OnLoaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        SetBinding()
        BoundCombo()
        btnOk.IsEnabled = False
    End Sub
#End Region

#Region " OnTextChanged event handler "
    Private Sub OnTextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)

        ' Typing opens the supplier dropdown so the filtered list is visible. Focus is then put
        ' back on the text box so further typing lands there.
        If Me.drpSuppliers.IsDropDownOpen = False Then
            Me.drpSuppliers.IsDropDownOpen = True
        End If
        ' when text box is changed, the full text search filter needs to be changed.
        C1.WPF.DataGrid.Filters.C1FullTextSearchBehavior.GetFullTextSearchBehavior(grdSuppliers).Filter = Me.txtSupplier.Text
        Me.txtSupplier.Focus()

    End Sub
#End Region

#Region " Methods "


    ''' <summary>
    ''' Adds one read-only text column per name, bound, sorted and filtered by that same property,
    ''' with the name as its header.
    ''' </summary>
    Private Sub SetDisplayProperties()

        ' Add columns.
        With Me.grdItems
            ' Add column definitions.
            For Each property_name As String In _defaultBindProperties
                Dim column As DataGridTextColumn = New DataGridTextColumn()
                column.Binding = New System.Windows.Data.Binding(property_name)
                column.SortMemberPath = property_name
                column.FilterMemberPath = property_name
                column.Header = property_name
                column.IsReadOnly = True
                .Columns.Add(column)

            Next


        End With
    End Sub
    ''' <summary>
    ''' Fixes the column order: stock code, supplier stock code, last order price, list price,
    ''' expiry date and price source.
    ''' </summary>
    Sub SetBinding()
        _defaultBindProperties.Add("StockItemCode")
        _defaultBindProperties.Add("SupplierStockCode")
        _defaultBindProperties.Add("LastOrderPrice")
        _defaultBindProperties.Add("ListPrice")

        _defaultBindProperties.Add("ListPriceExpiryDate")
        _defaultBindProperties.Add("PriceSource")
        SetDisplayProperties()

    End Sub
#End Region

#Region "Fill in Text"
    Private Sub OnFilterTextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        ' Filters the item grid's rows by a full-text search on the typed text.
        C1.WPF.DataGrid.Filters.C1FullTextSearchBehavior.GetFullTextSearchBehavior(grdItems).Filter =
            filterTextBox.Text
    End Sub
#End Region

#Region "Grid selection changed"
    Private Sub GrdSupplierSelectionChanged(sender As Object, e As DataGridSelectionChangedEventArgs) Handles grdSuppliers.SelectionChanged
        ' Acts only while the dropdown is open, so selection changes made while it is closed load
        ' nothing.
        If drpSuppliers.IsDropDownOpen Then
            Dim supplier As SupplierBrowseDTO

            supplier = TryCast(grdSuppliers.SelectedItem, SupplierBrowseDTO)

            If supplier IsNot Nothing Then
                txtShortName.Text = supplier.ShortName
                txtName.Text = supplier.AccountName
                txtSupplier.Text = supplier.AccountReference


                drpSuppliers.IsDropDownOpen = False
                ' The item list, counter and OK button are reset before the new supplier's items
                ' load, so no ticks carry over between suppliers.
                grdItems.ItemsSource = Nothing
                numberOfPriceListItemsSelected.Text = "Number of selected price list item(s) : 0"
                btnOk.IsEnabled = False
                Me.SelectedSupplier = supplier.AccountReference
                BoundGrid()
            End If

        End If
    End Sub
#End Region


End Class
End Namespace
