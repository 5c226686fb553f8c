' Generic base for a sales order spreadsheet tool that moves orders between worksheet ranges and
' an ISalesOrderAPI proxy, with subclasses supplying how orders are fetched by document number.
' Orders reach the sheet either through a browse object (InternalDownload) or by writing fetched
' orders straight into rows from a start index (InternalNoBrowseDownload). DeleteOrderItems reads
' the current document number from the sheet, fetches that order and opens a line-deletion dialog,
' while DeleteLine and InvokeDelete send a delete request through the proxy cast to IOrderAPI. The
' constructor routes proxy progress events to the progress display, and SavedMessage builds the
' post-save summary from the business DTO's children.
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Types.SalesOrder
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.Wpf

Imports Prilelia.Excelerator.Sage200.Finance.Forms
Imports Prilelia.Excelerator.Sage200.Finance.BaseBrowses
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Models
Imports System.Text

Namespace Prilelia.Excelerator.Sage200.Finance.SOP
    Public MustInherit Class Excelerator(Of TOrder As SalesOrderDTOBase, TDetail As SalesOrderItemDTO, TBase As SalesOrderBaseDTOBase)
        Inherits OrderExcelerator(Of TOrder, TDetail, TBase)
        ''' <summary>
        ''' Backing store for BusinessDTO; the setter casts to TBase, so assigning any other
        ''' business object type fails with an invalid cast.
        ''' </summary>
        Private _salesOrderBaseDTO As TBase
        Private _keyRangeName As String
        Private ReadOnly _proxy As ISalesOrderAPI
        Public Overrides ReadOnly Property KeyRangeName() As String
            Get
                ' Computed on first read and cached, so the full property name of TDetail.Code is
                ' built only once per instance.
                If _keyRangeName Is Nothing Then
                    _keyRangeName = Utils.GetFullPropertyName(Of TDetail)(Function(x) x.Code)
                End If
                Return _keyRangeName
            End Get
        End Property

        Protected Overrides ReadOnly Property HelpFileName As String
            Get
                Return "Sage200SalesOrder.html"
            End Get
        End Property

        Protected MustOverride Function GetOrdersByDocumentNumbers(ByVal dataArgs As OrderDataServiceArgs) As IEnumerable(Of TOrder)

        Public Property DocumentType As SalesOrderTypeEnum

        Protected Overrides Property BusinessDTO() As Prilelia.DTO.Base.Core.IMainBusinessObject
            Get
                Return _salesOrderBaseDTO
            End Get
            Set(ByVal value As Prilelia.DTO.Base.Core.IMainBusinessObject)
                _salesOrderBaseDTO = CType(value, TBase)
            End Set
        End Property

        Protected Overrides ReadOnly Property ProgramName As String
            Get
                Return "Sage200SalesOrderExcelerator"
            End Get
        End Property

        Protected Overrides ReadOnly Property SavedMessage() As String
            Get
                ' Reading this property also hides the progress display before the summary is
                ' built.
                HideProgress()

                Dim sb = New StringBuilder()

                ' Children are treated as Object, so IsOrderOnHold and DocumentNo are resolved
                ' late-bound at run time.
                For Each item As Object In _salesOrderBaseDTO.Children

                    If item.IsOrderOnHold IsNot Nothing AndAlso CBool(item.IsOrderOnHold) Then

                        ' Held orders are reported even with a blank number; the label upper-cases
                        ' the first character of OrderReplacementString and lower-cases the rest,
                        ' so "sALES" gives "Sales order 'X' saved as held."
                        sb.AppendLine(String.Format("{1} order '{0}' saved as held.", item.DocumentNo, Char.ToUpper(OrderReplacementString.First) & OrderReplacementString.Substring(1).ToLower()))
                    Else

                        'Order Saved
                        If Not String.IsNullOrWhiteSpace(item.DocumentNo) Then
                            ' An order that is not held and has a blank number adds no line.
                            sb.AppendLine($"Sales order '{item.DocumentNo}' saved.")
                        End If

                    End If

                Next

                ' Covers an empty Children collection as well as one where every order was
                ' skipped.
                If sb.Length = 0 Then
                    sb.AppendLine($"No Data Saved.")
                End If

                Return sb.ToString()
            End Get
        End Property

        Protected Overridable ReadOnly Property SaveProgressMessageDescription() As String
            Get
                Return "Saving Order..."
            End Get
        End Property

        Public ReadOnly Property BrowseIndex As Integer
            Get
                Return OffsetInBrowseRange
            End Get
        End Property

        Protected Sub InternalDownload(browseObject As OrderBrowseBase(Of TOrder, TDetail))
            Try

                ' Ranges are defined, the handlers attached and the ranges validated before the
                ' browse is displayed.
                DefineRanges()

                With browseObject
                    .IsDownload = True
                    .SpreadsheetIOAPI = SpreadsheetIOAPI
                    AddHandler .BeforeSelectedDataRetrieved, AddressOf RaiseStartDownloadingEvent
                    AddHandler .BeforePopulate, AddressOf RaiseAfterFetchedEvent

                    SpreadsheetAPI.ValidateRanges()

                    InternalDefineRanges()

                    .DisplayBrowse()

                    HideProgress()
                End With

            Catch ex As Exception
                HandleAppException(ex)
            End Try
        End Sub

        Protected Sub InternalNoBrowseDownload(orderNos As List(Of String), showClearRangeMessage As Boolean, startIndex As Integer)
            Try
                ' The flag is True only when RangeGroupStatus has no entry for TDetail.Code; it is
                ' passed as the header argument and decides whether rows advance.
                Dim isOrderDetailRangeGroupActive As Boolean = Not RangeGroupStatus.PropertyExists(Of TDetail)(Function(x) x.Code)

                ' Only the first entry of orderNos is fetched; an empty list fails here and is
                ' handled by the Catch.
                Dim items As List(Of TOrder) = GetOrdersByDocumentNumbers(CreateDataArgs(orderNos(0), isOrderDetailRangeGroupActive)).ToList()

                HideProgress()

                If items Is Nothing OrElse items.Count = 0 Then Return
                Dim index = startIndex
                ' The clear-ranges confirmation comes after the fetch, so declining leaves the
                ' sheet untouched.
                If showClearRangeMessage AndAlso Not ClearRangesMessage() Then Exit Sub

                For Each item As TOrder In items
                    If item IsNot Nothing Then SpreadsheetIOAPI.PutDTOToSheet(item, index)
                    ' With startIndex 3 and three orders, the flag True writes rows 3, 4 and 5;
                    ' False writes all three at row 3.
                    If isOrderDetailRangeGroupActive Then index += 1
                Next

            Catch ex As Exception
                HideProgress()
                HandleAppException(ex)
            Finally
                ' Runs on every exit path, so progress is hidden even after the early Return.
                HideProgress()
            End Try
        End Sub

        Protected Overrides ReadOnly Property AllowToSaveFileAfterPost As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overridable Function CreateDataArgs(documentNumber As String,
                                                      Optional header As Boolean = False) As OrderDataServiceArgs
            ' Wraps the single number in a one-item list; header defaults to False.
            Return New OrderDataServiceArgs(New List(Of String) From {documentNumber}, header)
        End Function

        ''' <summary>
        ''' Finds the document number the user is on; the error message is shown here, so callers
        ''' only need to test for an empty result.
        ''' </summary>
        Private Function InternalGetDocumentNo() As String
            Dim documentNo As String = String.Empty

            DefineRanges()

            If RangeGroupStatus.PropertyExists(Of TOrder)(Function(x) x.DocumentNo) Then
                If SpreadsheetIOAPI.GetRowCount(Of TOrder)(Function(x) x.DocumentNo) > 1 Then
                    ' With more than one row, walks upward from the current browse offset, e.g.
                    ' offset 4 with rows 4 and 3 blank and row 2 "SO10" returns "SO10".
                    For i = OffsetInBrowseRange To 1 Step -1
                        documentNo = SpreadsheetIOAPI.GetValue(Of TOrder)(i, Function(x) x.DocumentNo)
                        If Not String.IsNullOrWhiteSpace(documentNo) Then Exit For
                    Next
                End If

                ' Falls back to the first row when the upward walk found nothing or the range has
                ' a single row.
                If String.IsNullOrWhiteSpace(documentNo) Then
                    documentNo = SpreadsheetIOAPI.GetValue(Of TOrder)(1, Function(x) x.DocumentNo)
                End If
            End If

            If String.IsNullOrWhiteSpace(documentNo) Then
                CustomMessage.ShowMessage("Sales order number required.",
                                          "Required...",
                                          Windows.Forms.MessageBoxIcon.Information,
                                          Windows.Forms.MessageBoxButtons.OK,
                                          Windows.Forms.MessageBoxDefaultButton.Button1)
                Return String.Empty
            End If

            Return documentNo
        End Function

        Public Sub DeleteOrderItems()

            InternalDefineRanges()

            Dim documentNo As String = InternalGetDocumentNo()

            ' An empty result means the user has already been told a number is required.
            If String.IsNullOrWhiteSpace(documentNo) Then Exit Sub

            Try

                Dim args As OrderDataServiceArgs = CreateDataArgs(documentNo)

                Dim orders As IEnumerable(Of TOrder) = GetOrdersByDocumentNumbers(args)

                ' No matching order ends quietly without opening the dialog.
                If orders Is Nothing OrElse orders.Count = 0 Then Exit Sub

                Dim dialog As New DeleteSalesOrderItemsForm()
                ' Column names passed to the dialog for showing TDetail lines.
                Dim col As New List(Of String)
                col.Add("Code")
                col.Add("ItemDescription")
                col.Add("Warehouse")
                col.Add("LineQuantity")
                HideProgress()
                ' Only the first fetched order is given to the dialog, together with the delete
                ' callback.
                dialog.ShowForm(GetType(TDetail),
                                col,
                                orders(0),
                                AddressOf OnDeleteHandler)

            Catch ex As Exception
                HandleAppException(ex)
            End Try
        End Sub

        Private Function DeleteLine(ByVal dto As OrderDTO) As Boolean
            AttemptSaveSubBatch(dto, AddressOf InvokeDelete)
            ' Success is judged only by whether the DTO carries errors after the sub-batch save.
            Return Not dto.HasErrors
        End Function

        Private Function InvokeDelete(ByVal api As Prilelia.API.Types.Interfaces.IBusinessAPI, dto As MainBusinessDTO) As MainBusinessDTO
            ' The api argument is not used; the stored proxy must also implement IOrderAPI or the
            ' cast fails.
            Dim orderAPI As IOrderAPI = CType(_proxy, IOrderAPI)

            Return orderAPI.DeleteOrderItems(CType(dto, OrderDTO))

        End Function

        Public Sub New(proxy As ISalesOrderAPI)
            MyBase.New(proxy)

            _proxy = proxy
            ' Proxy progress updates are shown for the life of this instance.
            AddHandler _proxy.Progress, AddressOf OnProgress

            Dim licencingAPI = TryCast(proxy, ILicencingAPI)
            ' Proxies without ILicencingAPI are used unchanged.
            If licencingAPI IsNot Nothing Then licencingAPI.IsExcelerator = True

        End Sub

        Private Sub OnProgress(ByVal sender As Object, ByVal args As ProgressEventArgs)
            ' Only the description text of each progress event is shown.
            Progress.ShowProgress(args.Description)
        End Sub

    End Class
End Namespace
