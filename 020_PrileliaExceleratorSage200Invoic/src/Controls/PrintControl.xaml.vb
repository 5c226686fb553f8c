' Lets the user choose which sales documents to print and which invoice and credit note layouts to
' use. A host sets invoices and SalesOrderAPI and then calls BoundGrid, which builds the grid
' columns, refreshes each document's print status through the API, wraps each document in a
' selectable row and loads both layout lists. Row check boxes and the print-all toggle change the
' selection. OK sends the selected documents and the chosen layouts to the API, while Cancel
' closes the hosting Windows Forms form.
Imports System.Windows.Controls.Primitives
Imports C1.WPF
Imports Prilelia.Sage200.Finance.Server.Types.Invoicing
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Wpf
Imports System.Windows

Namespace Prilelia.Excelerator.Sage200.Invoicing.Controls

    Public Class PrintControl
        Delegate Function OkHandler(ByVal selectedItems As List(Of CustomerDTO)) As Boolean

        ''' <summary>
        ''' Must be set before BoundGrid, which reads it to fill the grid.
        ''' </summary>
        Public invoices As IEnumerable(Of SalesOrderDTOBase)
        Public SalesOrderAPI As ISOPInvoicesAPI
        Private _defaultBindProperties As New List(Of String)
        ''' <summary>
        ''' Set on every button click, so it is true whenever OK was pressed, even if the user then
        ''' declined or printing failed.
        ''' </summary>
        Private _isOk As Boolean

        Public Sub New()
            InitializeComponent()
        End Sub

        Public ReadOnly Property IsOk() As Boolean
            Get
                Return _isOk
            End Get
        End Property

        ''' <summary>
        ''' Each selected row contributes its document number and type. Both layout names are taken
        ''' from the combo box text and sent whatever mix of document types is selected.
        ''' </summary>
        Private Function PreparePrintList(items As List(Of ExtendedItemDTO)) As PrintDocumentsDTO
            Dim printList = New PrintDocumentsDTO
            For Each item As ExtendedItemDTO In items
                printList.Documents.Add(New DocumentDTO With {.DocumentNo = item.SalesOrderDTO.DocumentNo, .DocumentType = item.SalesOrderDTO.DocumentType})
            Next
            printList.CreditNoteLayout = Me.cboCreditNoteLayout.Text
            printList.InvoiceLayout = Me.cboInvoiceLayout.Text
            Return printList
        End Function

        Private Sub OnExit(sender As System.Object, e As EventArgs) Handles btnOk.Click, btnCancel.Click
            ' Which button was pressed is decided by the control's name.
            _isOk = CStr(CType(sender, System.Windows.Controls.Button).Name) = "btnOk"
            If _isOk Then
                Dim confirmResult = CustomMessage.ShowMessage("Are you sure to print selected invoice(s)?", "Confirmation...", System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                If confirmResult = System.Windows.Forms.DialogResult.No Then
                    Return
                End If

                ' Assumes BoundGrid has already set the grid's source to a List(Of
                ' ExtendedItemDTO).
                Dim items = CType(grdItems.ItemsSource, List(Of ExtendedItemDTO))
                Dim selectedItems = items.Where(Function(item) item.IsSelected).ToList
                If selectedItems.Count > 0 Then
                    Try
                        ' A False result and a thrown exception are both reported to the user
                        ' rather than propagated.
                        Dim result = SalesOrderAPI.PrintDocument(PreparePrintList(selectedItems))
                        If Not result Then
                            CustomMessage.ShowMessage("Error in printing")
                        Else
                            CustomMessage.ShowMessage("Printing sucessful")
                        End If
                    Catch ex As Exception
                        CustomMessage.ShowMessage(ex.Message, "Error on deleting...", System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                    End Try
                Else
                    CustomMessage.ShowMessage("Please select invoice(s) to print.", "Select...", System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                    Return
                End If
            Else
                ' Finds the Windows Forms form hosting this WPF content through the window handle
                ' of the button's presentation source, then closes it.
                Dim handle = CType(PresentationSource.FromVisual(sender), System.Windows.Interop.HwndSource).Handle
                Dim parent = System.Windows.Forms.Control.FromChildHandle(handle)
                parent.FindForm.Close()
            End If
        End Sub

        ''' <summary>
        ''' Recounts the selection on every change; with two rows ticked the label ends in ": 2" and
        ''' OK is enabled, and with none ticked OK is disabled.
        ''' </summary>
        Private Sub OnCheckedChanged(sender As System.Object, e As System.Windows.RoutedEventArgs)
            Dim items = CType(grdItems.ItemsSource, List(Of ExtendedItemDTO))
            Dim selectedItems = items.Where(Function(item) item.IsSelected).ToList
            Dim numberOfCustomers As Integer = selectedItems.Count()

            numberOfCustomersSelected.Text = "Number of selected invoice item(s) : " & numberOfCustomers
            btnOk.IsEnabled = (numberOfCustomers > 0)
        End Sub

        Private Sub UpdateDocumentPrintStatus()
            For Each invoice In invoices
                ' One API call per document, made before the rows are built, so the status column
                ' shows current values.
                invoice.DocumentPrintStatus = SalesOrderAPI.GetDocumentPrintStatus(invoice)
            Next
        End Sub

        Public Sub BoundGrid()
            Dim invoiceLayouts As New List(Of String)
            Dim creditNoteLayouts As New List(Of String)
            SetInternalBinding()
            UpdateDocumentPrintStatus()
            ' Clearing the source first makes the grid rebind to the newly built row list.
            grdItems.ItemsSource = Nothing
            grdItems.ItemsSource = invoices.Select(Function(s) New ExtendedItemDTO(s)).ToList
            invoiceLayouts = SalesOrderAPI.GetInvoicePrintLayouts
            creditNoteLayouts = SalesOrderAPI.GetCreditNotePrintLayouts
            Me.cboInvoiceLayout.ItemsSource = invoiceLayouts
            ' The first layout in each list is preselected, so each API must return at least one
            ' layout.
            Me.cboInvoiceLayout.SelectedItem = invoiceLayouts.Item(0)
            Me.cboCreditNoteLayout.ItemsSource = creditNoteLayouts
            Me.cboCreditNoteLayout.SelectedItem = creditNoteLayouts.Item(0)
        End Sub

        Private Sub OnLoaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
            ' OK stays disabled until a selection change enables it.
            btnOk.IsEnabled = False
        End Sub

        Private Sub SetDisplayProperties()
            #Disable Warning BC42016
            With grdItems
            #Enable Warning BC42016
                ' Adds one read-only text column per bound path, with the header stripped of its
                ' prefix; "SalesOrderDTO.DocumentNo" is shown as "DocumentNo".
                For Each prop In _defaultBindProperties
                    Dim column As C1.WPF.DataGrid.DataGridTextColumn = New C1.WPF.DataGrid.DataGridTextColumn()
                    column.Binding = New System.Windows.Data.Binding(prop)
                    column.SortMemberPath = prop
                    column.FilterMemberPath = prop
                    column.Header = prop.Replace("SalesOrderDTO.", "")
                    column.IsReadOnly = True
                    .Columns.Add(column)
                Next
            End With
        End Sub

        ''' <summary>
        ''' The paths run through the row wrapper's SalesOrderDTO property. Each call appends them
        ''' to the list and then adds their columns to the grid.
        ''' </summary>
        Public Sub SetInternalBinding()
            _defaultBindProperties.Add("SalesOrderDTO.DocumentType")
            _defaultBindProperties.Add("SalesOrderDTO.DocumentNo")
            _defaultBindProperties.Add("SalesOrderDTO.Account")
            _defaultBindProperties.Add("SalesOrderDTO.DocumentPrintStatus")
            SetDisplayProperties()
        End Sub

        Private Sub PrintAll_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles PrintAll.Checked
            For Each item In CType(grdItems.ItemsSource, List(Of ExtendedItemDTO))
                item.IsSelected = True
            Next
            ' ExtendedItemDTO raises no change notifications, so the grid must be refreshed to
            ' show the new check states.
            grdItems.Refresh(False, True, True, True, True)
        End Sub

        Private Sub PrintAll_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs) Handles PrintAll.Unchecked
            For Each item In CType(grdItems.ItemsSource, List(Of ExtendedItemDTO))
                item.IsSelected = False
            Next
            grdItems.Refresh(False, True, True, True, True)
        End Sub

    End Class

    ''' <summary>
    ''' A grid row that pairs a sales document with the user's selection flag.
    ''' </summary>
    Public Class ExtendedItemDTO
        Public Sub New(salesOrderDTO As SalesOrderDTOBase)
            Me.SalesOrderDTO = salesOrderDTO
        End Sub

        Public Property SalesOrderDTO As SalesOrderDTOBase

        Public Property IsSelected As Boolean

        Public Property DocumentPrintStatus As String

    End Class

End Namespace
