' Reads and writes purchase order detail lines in the podetm table, plus the companion podetpgm
' row for stock or service lines and the povhstm rows tied to an order. Save fills a parameter set
' whose order matches the column list of a positional INSERT, then runs it. The insert and delete
' paths touch podetpgm only when ProjectConfig.DA0533 or DA0512 is on, and povhstm only when
' DA0533 is on. GetOrderLines loads lines, with optional row locks, and then attaches NL
' distributions through PQNLCodeDAO, so that property has to be set first. UpdateForInvoice adds
' amounts to running totals, and UpdateForReceipt overwrites quantities and costs behind a
' rowstamp check when the version is 6 or later.
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Globalization
Imports System.Data
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.API.Framework

Imports Prilelia.DTO.Base
Imports Prilelia.API.Types
Imports System.Runtime.InteropServices
Imports Prilelia.IxleVo.Distribution.Types

Public Class PODetailDAO

    Inherits SageBaseDAO
    Implements IPODetailDAO


#Region "Interface Properties"

    ''' <summary>
    ''' Holds the DAO used to fetch NL distributions. It is only assigned from outside, and
    ''' AddNLDistributions dereferences it for every line that GetOrderLines(POOrderDTO, ...) loads.
    ''' </summary>
    Private _pqNLCodeDAO As IPONLCodeBaseDAO
    Public Property PQNLCodeDAO() As IPONLCodeBaseDAO
        Get
            Return _pqNLCodeDAO
        End Get
        Set(value As IPONLCodeBaseDAO)
            _pqNLCodeDAO = value
        End Set
    End Property

#End Region

    Sub New()
        MyBase.New(SageModules.PurchaseOrdering)
    End Sub

    ''' <summary>
    ''' Adds an invoiced quantity and value to one line. The update is keyed on the order number and
    ''' on the line number padded to the stored four-character form.
    ''' </summary>
    Public Sub UpdateForInvoice(ByRef sOrderNo As String, ByRef iOrderLineNo As Integer, ByRef addInvQtyToDate As Double, ByRef addInvValueLogged As Double) Implements IPODetailDAO.UpdateForInvoice
        Dim sUpSQL As String

        ' The SET clauses add the parameters to the stored values, so callers pass only the
        ' increment for this invoice, never the new total. If no row matches, nothing changes and
        ' no error is raised.
        sUpSQL = _
           "UPDATE " + FullTableName("podetm") + _
           " set inv_qty_to_date = inv_qty_to_date + @inv_qty_to_date, " + _
           "  inv_value_logged = inv_value_logged + @inv_value_logged " + _
           " where order_no=@order_no and order_line_no=@order_line_no"

        Dim mParamBuilder As Spring.Data.Common.IDbParametersBuilder = CreateDbParametersBuilder()
        With mParamBuilder
            .Create.Name("inv_qty_to_date").Type(DbType.Double).Value(addInvQtyToDate)
            .Create.Name("inv_value_logged").Type(DbType.Double).Value(addInvValueLogged)
            .Create.Name("order_no").Type(DbType.String).Size(10).Value(sOrderNo)
            .Create.Name("order_line_no").Type(DbType.String).Size(4).Value(String.Format("{0, 4}", iOrderLineNo, 4))


        End With
        Dim myParams As Spring.Data.Common.IDbParameters = mParamBuilder.GetParameters
        AdoTemplate.ExecuteScalar(CommandType.Text, sUpSQL, myParams)

    End Sub
#Region "Save Detail"


    ''' <summary>
    ''' Builds the podetm INSERT with positional ? placeholders. The column names appear in
    ''' alphabetical order, the same order CreateParameters uses, so any new column needs a name
    ''' here, a placeholder and a parameter at the same position.
    ''' </summary>
    Private Function InsertSql() As String
        Dim strSql As String = ""

        strSql = "INSERT INTO " & FullTableName("podetm") & _
        "( alloc_expect_cost,bundle_line_ref,cost_per_unit,cost_price_u,date_completed,date_required,delivery_no1,delivery_no2,delivery_no3,description,discount,discount_code,discount_price_u,discount_tran_u,foreign_exp_cost,foreign_total_act,foreign_total_exp,goods_vat_ind,grn_required,inv_qty_to_date,inv_value_logged,inv_value_posted,level_of_detail,line_type,list_cost_price_u,list_cost_stock_u,list_cost_tran_u,local_expect_cost,local_total_actual,local_total_expect,log_inv_by_qty,long_description,mrp_flag,new_rec_this_run,new_vat_code,nl_category,order_line_no,order_no,orig_qty,pricing_unit,pricing_unit_fact,pricing_unit_op,product,qty_invoiced,qty_issued,qty_ordered,qty_received,qty_returned,serial_indic,ship_date,spare,status,stock_unit_dp,tran_code1,tran_code2,tran_code3,tran_exp_cost,tran_exp_fcost,tran_inv_qty,tran_order_qty,tran_orig_orderq,tran_qty_returned,tran_recd_qty,trans_unit_dp,unalloc_qty,unit_code,unit_factor,unit_group,unit_operand,value_disc_flag,vat_code,warehouse,weight)"
        ' The placeholder list has to stay the same length as the column list above and as the
        ' parameter list in CreateParameters.
        strSql = strSql & " VALUES ( ?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,? ,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

        Return strSql
    End Function
    ''' <summary>
    ''' Declares the 73 podetm insert parameters with their types and string sizes, but gives them
    ''' no values. SetParameters fills them afterwards by name. The string sizes follow the column
    ''' widths; for example order_no is 10 characters and order_line_no is 4.
    ''' </summary>
    Private Function CreateParameters() As Spring.Data.Common.IDbParameters
        Dim myParamBuilder As Spring.Data.Common.IDbParametersBuilder = CreateDbParametersBuilder()
        With myParamBuilder
            .Create.Name("alloc_expect_cost").Type(DbType.Double)
            .Create.Name("bundle_line_ref").Type(DbType.String).Size(5)
            .Create.Name("cost_per_unit").Type(DbType.Double)
            .Create.Name("cost_price_u").Type(DbType.Double)
            .Create.Name("date_completed").Type(DbType.Date)
            .Create.Name("date_required").Type(DbType.Date)
            .Create.Name("delivery_no1").Type(DbType.String).Size(8)
            .Create.Name("delivery_no2").Type(DbType.String).Size(8)
            .Create.Name("delivery_no3").Type(DbType.String).Size(8)
            .Create.Name("description").Type(DbType.String).Size(20)
            .Create.Name("discount").Type(DbType.Double)
            .Create.Name("discount_code").Type(DbType.String).Size(8)
            .Create.Name("discount_price_u").Type(DbType.Double)
            .Create.Name("discount_tran_u").Type(DbType.Double)
            .Create.Name("foreign_exp_cost").Type(DbType.Double)
            .Create.Name("foreign_total_act").Type(DbType.Double)
            .Create.Name("foreign_total_exp").Type(DbType.Double)
            .Create.Name("goods_vat_ind").Type(DbType.String).Size(1)
            .Create.Name("grn_required").Type(DbType.String).Size(1)
            .Create.Name("inv_qty_to_date").Type(DbType.Double)
            .Create.Name("inv_value_logged").Type(DbType.Double)
            .Create.Name("inv_value_posted").Type(DbType.Double)
            .Create.Name("level_of_detail").Type(DbType.String).Size(1)
            .Create.Name("line_type").Type(DbType.String).Size(1)
            .Create.Name("list_cost_price_u").Type(DbType.Double)
            .Create.Name("list_cost_stock_u").Type(DbType.Double)
            .Create.Name("list_cost_tran_u").Type(DbType.Double)
            .Create.Name("local_expect_cost").Type(DbType.Double)
            .Create.Name("local_total_actual").Type(DbType.Double)
            .Create.Name("local_total_expect").Type(DbType.Double)
            .Create.Name("log_inv_by_qty").Type(DbType.String).Size(1)
            .Create.Name("long_description").Type(DbType.String).Size(40)
            .Create.Name("mrp_flag").Type(DbType.String).Size(1)
            .Create.Name("new_rec_this_run").Type(DbType.String).Size(1)
            .Create.Name("new_vat_code").Type(DbType.String).Size(3)
            .Create.Name("nl_category").Type(DbType.String).Size(3)
            .Create.Name("order_line_no").Type(DbType.String).Size(4)
            .Create.Name("order_no").Type(DbType.String).Size(10)
            .Create.Name("orig_qty").Type(DbType.Double)
            .Create.Name("pricing_unit").Type(DbType.String).Size(6)
            .Create.Name("pricing_unit_fact").Type(DbType.Double)
            .Create.Name("pricing_unit_op").Type(DbType.String).Size(1)
            .Create.Name("product").Type(DbType.String).Size(20)
            .Create.Name("qty_invoiced").Type(DbType.Double)
            .Create.Name("qty_issued").Type(DbType.Double)
            .Create.Name("qty_ordered").Type(DbType.Double)
            .Create.Name("qty_received").Type(DbType.Double)
            .Create.Name("qty_returned").Type(DbType.Double)
            .Create.Name("serial_indic").Type(DbType.String).Size(1)
            .Create.Name("ship_date").Type(DbType.Date)
            .Create.Name("spare").Type(DbType.String).Size(20)
            .Create.Name("status").Type(DbType.String).Size(1)
            .Create.Name("stock_unit_dp").Type(DbType.String).Size(1)
            .Create.Name("tran_code1").Type(DbType.String).Size(10)
            .Create.Name("tran_code2").Type(DbType.String).Size(10)
            .Create.Name("tran_code3").Type(DbType.String).Size(10)
            .Create.Name("tran_exp_cost").Type(DbType.Double)
            .Create.Name("tran_exp_fcost").Type(DbType.Double)
            .Create.Name("tran_inv_qty").Type(DbType.Double)
            .Create.Name("tran_order_qty").Type(DbType.Double)
            .Create.Name("tran_orig_orderq").Type(DbType.Double)
            .Create.Name("tran_qty_returned").Type(DbType.Double)
            .Create.Name("tran_recd_qty").Type(DbType.Double)
            .Create.Name("trans_unit_dp").Type(DbType.String).Size(1)
            .Create.Name("unalloc_qty").Type(DbType.Double)
            .Create.Name("unit_code").Type(DbType.String).Size(10)
            .Create.Name("unit_factor").Type(DbType.Double)
            .Create.Name("unit_group").Type(DbType.String).Size(1)
            .Create.Name("unit_operand").Type(DbType.String).Size(1)
            .Create.Name("value_disc_flag").Type(DbType.String).Size(1)
            .Create.Name("vat_code").Type(DbType.String).Size(1)
            .Create.Name("warehouse").Type(DbType.String).Size(2)
            .Create.Name("weight").Type(DbType.Double)

        End With
        Return myParamBuilder.GetParameters
    End Function
    ''' <summary>
    ''' Copies a detail DTO and its parent order into the insert parameters. Nullable cost and
    ''' quantity fields fall back to 0, missing analysis codes and unit codes become "", and several
    ''' columns get fixed starting values for a new line.
    ''' </summary>
    Private Sub SetParameters(ByVal params As Spring.Data.Common.IDbParameters, ByVal detailDTO As PODetailDTO)
        With params
            ' orderDTO is used only for the order number. The line type mapping that follows
            ' stores Part as "C", Product as "P", and any other line type as "S".
            Dim orderDTO As POOrderDTO = detailDTO.POOrderDTO
            ' set the values 

            If detailDTO.OrderLineType = PODetailDTO.eOrderLineType.Part Then
                params("@line_type").Value = "C"
            ElseIf detailDTO.OrderLineType = PODetailDTO.eOrderLineType.Product Then
                params("@line_type").Value = "P"
            Else
                params("@line_type").Value = "S"
            End If


            ' Columns that track allocation, actual totals, issues, returns and posting always
            ' start at zero on a new line.
            params("@alloc_expect_cost").Value = 0.0R 'dummy database value
            params("@bundle_line_ref").Value = detailDTO.BundleLineRef
            params("@cost_per_unit").Value = 1.0R
            ' Price feeds both cost_price_u and tran_exp_fcost further down, each with the same
            ' fall-back to 0 when it is Nothing.
            If detailDTO.Price IsNot Nothing Then
                params("@cost_price_u").Value = detailDTO.Price
            Else
                params("@cost_price_u").Value = 0
            End If

            ' A missing completion date is written as a database NULL. date_required is passed as
            ' it stands, with no such fall-back.
            If detailDTO.DateCompleted.HasValue Then
                params("@date_completed").Value = detailDTO.DateCompleted
            Else
                params("@date_completed").Value = DBNull.Value
            End If


            params("@date_required").Value = detailDTO.RequiredDate
            params("@delivery_no1").Value = detailDTO.DeliveryNo1
            params("@delivery_no2").Value = detailDTO.DeliveryNo2
            params("@delivery_no3").Value = detailDTO.DeliveryNo3
            params("@description").Value = detailDTO.Description
            ' One PercentageDiscount value is written to all three discount columns: discount,
            ' discount_price_u and discount_tran_u.
            params("@discount").Value = detailDTO.PercentageDiscount
            params("@discount_code").Value = detailDTO.ProductDiscountCategory
            params("@discount_price_u").Value = detailDTO.PercentageDiscount
            params("@discount_tran_u").Value = detailDTO.PercentageDiscount

            ' foreign_exp_cost takes the supplier-currency stock unit cost.
            If detailDTO.ActualPrice.SupplierCurrencyCosts.Stock IsNot Nothing Then
                params("@foreign_exp_cost").Value = detailDTO.ActualPrice.SupplierCurrencyCosts.Stock
            Else
                params("@foreign_exp_cost").Value = 0
            End If

            params("@foreign_total_act").Value = 0.0R
            ' The expected foreign total is the supplier stock cost times the ordered stock
            ' quantity, rounded to the supplier currency's decimal places. For example, 2.5 × 4 =
            ' 10 at 2 places. If either value is Nothing, the total is 0.
            If detailDTO.ActualPrice.SupplierCurrencyCosts.Stock IsNot Nothing And detailDTO.QtyOrdered.Stock IsNot Nothing Then
                params("@foreign_total_exp").Value = Utils.NewRound(detailDTO.ActualPrice.SupplierCurrencyCosts.Stock * detailDTO.QtyOrdered.Stock, detailDTO.POOrderDTO.SupplierCurrencyConv.DecimalPlaces)
            Else
                params("@foreign_total_exp").Value = 0
            End If

            params("@goods_vat_ind").Value = detailDTO.GoodsVATIndicator
            params("@grn_required").Value = detailDTO.GRNRequired
            params("@inv_qty_to_date").Value = detailDTO.InvoiceQtyToDate
            params("@inv_value_logged").Value = 0.0R
            params("@inv_value_posted").Value = 0.0R
            params("@level_of_detail").Value = String.Empty
            ' List prices are stored in pricing, stock and transaction units from the
            ' supplier-currency costs. Each one falls back to 0 on its own.
            If detailDTO.ListPrice.SupplierCurrencyCosts.Pricing IsNot Nothing Then
                params("@list_cost_price_u").Value = detailDTO.ListPrice.SupplierCurrencyCosts.Pricing
            Else
                params("@list_cost_price_u").Value = 0
            End If

            If detailDTO.ListPrice.SupplierCurrencyCosts.Stock IsNot Nothing Then
                params("@list_cost_stock_u").Value = detailDTO.ListPrice.SupplierCurrencyCosts.Stock
            Else
                params("@list_cost_stock_u").Value = 0
            End If
            If detailDTO.ListPrice.SupplierCurrencyCosts.Transaction IsNot Nothing Then
                params("@list_cost_tran_u").Value = detailDTO.ListPrice.SupplierCurrencyCosts.Transaction
            Else
                params("@list_cost_tran_u").Value = 0
            End If

            ' The base-currency stock cost goes to local_expect_cost and also drives
            ' local_total_expect below.
            If detailDTO.ActualPrice.BaseCosts.Stock IsNot Nothing Then
                params("@local_expect_cost").Value = detailDTO.ActualPrice.BaseCosts.Stock
            Else
                params("@local_expect_cost").Value = 0
            End If
            params("@local_total_actual").Value = 0.0R
            ' This total is rounded with the local decimal places from SageConfig.LocDp(), not the
            ' supplier currency's. For example, a base cost of 1.333 × 3 = 3.999 becomes 4.00 at 2
            ' places.
            If detailDTO.ActualPrice.BaseCosts.Stock IsNot Nothing And detailDTO.QtyOrdered.Stock IsNot Nothing Then
                params("@local_total_expect").Value = APIUtils.NewRound(detailDTO.ActualPrice.BaseCosts.Stock * detailDTO.QtyOrdered.Stock, SageConfig.LocDp())
            Else
                params("@local_total_expect").Value = 0
            End If
            params("@log_inv_by_qty").Value = detailDTO.LogInvByQty
            params("@long_description").Value = detailDTO.LongDescription
            params("@mrp_flag").Value = String.Empty
            params("@new_rec_this_run").Value = "Y"
            ' Left keeps at most the first three characters, which matches the Size(3) declared
            ' for new_vat_code. vat_code itself is written as an empty string further down.
            params("@new_vat_code").Value = Left(detailDTO.VATCode, 3)
            params("@nl_category").Value = detailDTO.NLCategory
            ' OrderLineNoData is the stored key form of the line number. UpdateForReceipt and
            ' SetParametersPG use it the same way.
            params("@order_line_no").Value = detailDTO.OrderLineNoData
            params("@order_no").Value = orderDTO.OrderNumber

            ' On insert, orig_qty and qty_ordered both take the ordered stock quantity. The
            ' transaction-unit pair, tran_order_qty and tran_orig_orderq, likewise share the
            ' ordered transaction quantity.
            If detailDTO.QtyOrdered.Stock IsNot Nothing Then
                params("@orig_qty").Value = detailDTO.QtyOrdered.Stock
            Else
                params("@orig_qty").Value = 0
            End If

            ' UnitCode, or "" when it is Nothing, is written to both pricing_unit and unit_code.
            If detailDTO.UnitCode IsNot Nothing Then
                params("@pricing_unit").Value = detailDTO.UnitCode
            Else
                params("@pricing_unit").Value = ""
            End If
            ' The pricing unit conversion is stored as a fixed factor of 1 with operand "*". The
            ' real transaction-to-stock conversion goes in unit_factor and unit_operand.
            params("@pricing_unit_fact").Value = 1.0R
            params("@pricing_unit_op").Value = "*"
            params("@product").Value = detailDTO.Product
            If detailDTO.QtyInvoiced.Stock IsNot Nothing Then
                params("@qty_invoiced").Value = detailDTO.QtyInvoiced.Stock
            Else
                params("@qty_invoiced").Value = 0
            End If
            params("@qty_issued").Value = 0.0R
            If detailDTO.QtyOrdered.Stock IsNot Nothing Then
                params("@qty_ordered").Value = detailDTO.QtyOrdered.Stock
            Else
                params("@qty_ordered").Value = 0
            End If

            If detailDTO.QtyReceived.Stock IsNot Nothing Then
                params("@qty_received").Value = detailDTO.QtyReceived.Stock
            Else
                params("@qty_received").Value = 0
            End If
            params("@qty_returned").Value = 0.0R
            params("@serial_indic").Value = detailDTO.SerialInd
            ' ship_date always gets the fixed date 1/1/1900 instead of a NULL.
            params("@ship_date").Value = #1/1/1900#
            params("@spare").Value = String.Empty
            params("@status").Value = detailDTO.Status
            ' Decimal places are stored as text in a single-character column. For example, 2 is
            ' written as "2". The stock side uses ToDecimalPlaces and the transaction side,
            ' further down, uses FromDecimalPlaces.
            params("@stock_unit_dp").Value = CStr(detailDTO.TransStockConv.ToDecimalPlaces)
            If detailDTO.Analysis1 IsNot Nothing Then
                params("@tran_code1").Value = detailDTO.Analysis1
            Else
                params("@tran_code1").Value = ""
            End If
            If detailDTO.Analysis2 IsNot Nothing Then
                params("@tran_code2").Value = detailDTO.Analysis2
            Else
                params("@tran_code2").Value = ""
            End If
            If detailDTO.Analysis3 IsNot Nothing Then
                params("@tran_code3").Value = detailDTO.Analysis3
            Else
                params("@tran_code3").Value = ""
            End If

            If detailDTO.ActualPrice.BaseCosts.Transaction IsNot Nothing Then
                params("@tran_exp_cost").Value = detailDTO.ActualPrice.BaseCosts.Transaction
            Else
                params("@tran_exp_cost").Value = 0
            End If
            If detailDTO.Price IsNot Nothing Then
                params("@tran_exp_fcost").Value = detailDTO.Price
            Else
                params("@tran_exp_fcost").Value = 0
            End If
            ' Invoiced and received quantities are copied in both stock and transaction units,
            ' each defaulting to 0 when absent.
            If detailDTO.QtyInvoiced.Transaction IsNot Nothing Then
                params("@tran_inv_qty").Value = detailDTO.QtyInvoiced.Transaction
            Else
                params("@tran_inv_qty").Value = 0
            End If
            If detailDTO.QtyOrdered.Transaction IsNot Nothing Then
                params("@tran_order_qty").Value = detailDTO.QtyOrdered.Transaction
            Else
                params("@tran_order_qty").Value = 0
            End If

            If detailDTO.QtyOrdered.Transaction IsNot Nothing Then
                params("@tran_orig_orderq").Value = detailDTO.QtyOrdered.Transaction
            Else
                params("@tran_orig_orderq").Value = 0
            End If
            params("@tran_qty_returned").Value = 0.0R
            If detailDTO.QtyReceived.Transaction IsNot Nothing Then
                params("@tran_recd_qty").Value = detailDTO.QtyReceived.Transaction
            Else
                params("@tran_recd_qty").Value = 0
            End If
            params("@trans_unit_dp").Value = CStr(detailDTO.TransStockConv.FromDecimalPlaces)
            params("@unalloc_qty").Value = 0.0R
            If detailDTO.UnitCode IsNot Nothing Then
                params("@unit_code").Value = detailDTO.UnitCode
            Else
                params("@unit_code").Value = ""
            End If
            ' The transaction-to-stock conversion factor and method come straight from
            ' TransStockConv, with no null fall-back.
            params("@unit_factor").Value = detailDTO.TransStockConv.ConversionFactor
            params("@unit_group").Value = String.Empty
            params("@unit_operand").Value = detailDTO.TransStockConv.ConversionMethod
            ' The Boolean discount flag becomes "Y" or "N" to fit the one-character column.
            params("@value_disc_flag").Value = IIf(detailDTO.valueDiscountFlag, "Y", "N")
            params("@vat_code").Value = String.Empty
            params("@warehouse").Value = detailDTO.Warehouse
            params("@weight").Value = detailDTO.Weight
        End With
    End Sub

    ''' <summary>
    ''' Inserts one detail line. The parameters are built, the positional SQL is converted with
    ''' ConvertParameterString against those parameters, and the values are filled before execution.
    ''' Stock or service lines also get a podetpgm row when DA0533 or DA0512 is on. Exceptions are
    ''' rethrown unchanged to the caller.
    ''' </summary>
    Public Sub Save(ByRef poDetailDTO As PODetailDTO) Implements IPODetailDAO.Save
        Try
            'initial create
            Dim params As Spring.Data.Common.IDbParameters = CreateParameters()
            Dim insertQuery As String = ConvertParameterString(InsertSql(), params)
            SetParameters(params, poDetailDTO)
            AdoTemplate.ExecuteScalar(CommandType.Text, insertQuery, params)
            ' The podetpgm insert reads the order number from poDetailDTO.POOrderDTO, so the
            ' detail must already be linked to its order.
            If poDetailDTO.IsStockService() Then
                If ProjectConfig.DA0533 Or ProjectConfig.DA0512 Then
                    InsertRowPG(poDetailDTO.POOrderDTO.OrderNumber, poDetailDTO)
                End If
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Loads the requested lines and appends them to the order's existing PODetailDTOList, without
    ''' clearing it first. Each line gets its NL distributions and a back-reference to the order. An
    ''' empty lines array loads every line of the order.
    ''' </summary>
    Public Sub GetOrderLines(ByRef poOrderDTO As POOrderDTO, ByVal lines() As Integer, Optional ByRef bLock As Boolean = False) Implements IPODetailDAO.GetOrderLines
        Dim poOrderLineDTOList As List(Of PODetailDTO) = GetOrderLines(poOrderDTO.OrderNumber, lines, bLock)
        For Each orderLineDTO As PODetailDTO In poOrderLineDTOList
            poOrderDTO.PODetailDTOList.Add(orderLineDTO)
            ' This call goes through PQNLCodeDAO, which has to be set before this method is used.
            AddNLDistributions(poOrderDTO.OrderNumber, orderLineDTO)
            orderLineDTO.POOrderDTO = poOrderDTO
        Next

        If lines.Length > 0 Then
            If lines.Length <> poOrderDTO.PODetailDTOList.Count Then
                For Each lineNumber As Integer In lines
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the detail lines of one order, either all of them or only the listed line numbers.
    ''' When bLock is True, the rows are locked for the caller's transaction. A Nothing lines array
    ''' returns Nothing without querying.
    ''' </summary>
    Public Function GetOrderLines(ByVal orderNumber As String, ByVal lines() As Integer, Optional ByRef bLock As Boolean = False) As List(Of PODetailDTO) Implements IPODetailDAO.GetOrderLines
        GetOrderLines = Nothing

        If lines Is Nothing Then Exit Function
        Dim myParamBuilder As Spring.Data.Common.IDbParametersBuilder = CreateDbParametersBuilder()
        Dim strSql As String = ""
        ' With DA0533 on, the podetpgm analysis and tolerance columns are outer-joined so that
        ' lines with no podetpgm row are still returned, with NULLs in those columns.
        If ProjectConfig.DA0533 Then
            strSql = "select A.* , B.order_line_no as detpglineno, analysis_a, analysis_b, analysis_c, analysis_d, analysis_e, analysis_f, delivery_qty_tol, invoice_price_tol, invoice_qty_tol, invoice_value_tol from "
            ' Oracle uses the (+) outer-join syntax and takes no table hint, so LockSQL returns ""
            ' here and locking is added at the end as "for update".
            If IsOracle Then
                strSql = strSql & FullTableName("podetm") & LockSQL(bLock) & " A, " & _
                                   FullTableName("podetpgm") & " B where A.order_no = B.order_no(+) and A.order_line_no = B.order_line_no(+) " & _
                                   " and A.order_no = @OrderNumber"
            Else
                ' On SQL Server, the lock hint from LockSQL has to follow the podetm alias A,
                ' before the join.
                strSql = strSql & FullTableName("podetm") & " A " & LockSQL(bLock) & " left outer join  " & FullTableName("podetpgm") & " B " & _
                  "on A.order_no = B.order_no and A.order_line_no = B.order_line_no " & _
                  " where A.order_no = @OrderNumber"
            End If
        Else
            strSql = "select  * from " & FullTableName("podetm") & " A " & LockSQL(bLock) & " where order_no = @OrderNumber "
        End If

        With myParamBuilder
            .Create.Name("OrderNumber").Type(DbType.String).Value(orderNumber)
            ' Each requested line number becomes its own parameter, OrderLineNo0, OrderLineNo1 and
            ' so on, padded to four characters. For example, lines {1, 12} add " and
            ' A.order_line_no in (@OrderLineNo0,@OrderLineNo1)" with the values "   1" and "  12".
            If lines.Length > 0 Then
                Dim listStr As New System.Text.StringBuilder()
                For idx As Integer = 0 To lines.Length - 1
                    Dim psuedoName As String = String.Format("OrderLineNo{0}", idx)
                    .Create.Name(psuedoName).Type(DbType.String).Value(String.Format("{0, 4}", lines(idx)))
                    If (idx = 0) Then
                        listStr.Append(" and A.order_line_no in (")
                    Else
                        listStr.Append(",")
                    End If
                    listStr.AppendFormat("@" + psuedoName)
                Next
                listStr.Append(")")
                strSql = strSql + listStr.ToString
            End If
        End With
        ' Oracle's row lock is appended after every filter, because FOR UPDATE has to end the
        ' statement.
        If bLock AndAlso IsOracle Then strSql &= " for update of A.order_no"
        ' The row mapper gets the configured Sage500Version, so the mapping can depend on it.
        Return AdoTemplate.QueryWithRowMapper(Of PODetailDTO)(CommandType.Text, strSql, New PODetailRowMapper(SageConfig.Sage500Version), myParamBuilder.GetParameters())
    End Function

    ''' <summary>
    ''' HOLDLOCK keeps shared locks until the enclosing transaction ends, and ROWLOCK asks for
    ''' row-level locks. Without a transaction, the locks last only for the statement. Oracle takes
    ''' no table hints, so there GetOrderLines locks the rows with "for update" instead.
    ''' </summary>
    Private Function LockSQL(ByRef bLock As Boolean) As String

        Return IIf(bLock AndAlso Not IsOracle, " with (HOLDLOCK, ROWLOCK) ", "")
    End Function

    ''' <summary>
    ''' Appends the NL distributions that PQNLCodeDAO returns for this order and line number to the
    ''' line's PONLDistributions.
    ''' </summary>
    Private Sub AddNLDistributions(ByRef orderNumber As String, ByRef oPODetailDTO As PODetailDTO)
        For Each nlDistributionDTO As NLDistributionDTO In PQNLCodeDAO.GetDistributions(orderNumber, oPODetailDTO.OrderLineNo)
            oPODetailDTO.PONLDistributions.Add(nlDistributionDTO)
        Next
    End Sub


    ''' <summary>
    ''' Deletes every detail row of an order from podetm, then from povhstm when DA0533 is on, and
    ''' from podetpgm when DA0533 or DA0512 is on. This method opens no transaction of its own.
    ''' </summary>
    Public Sub DeleteForOrder(ByRef poOrderNo As String) Implements IPODetailDAO.DeleteForOrder

        ' Each statement gets a new parameter collection from OrderNoParameters instead of sharing
        ' one between commands.
        AdoTemplate.ExecuteNonQuery(CommandType.Text, "delete from " & FullTableName("podetm") & " where order_no = @OrderNo", OrderNoParameters(poOrderNo))
        If ProjectConfig.DA0533 Then
            AdoTemplate.ExecuteNonQuery(CommandType.Text, "delete from " & FullTableName("povhstm") & " where order_no = @OrderNo", OrderNoParameters(poOrderNo))
        End If
        If ProjectConfig.DA0533 Or ProjectConfig.DA0512 Then
            AdoTemplate.ExecuteNonQuery(CommandType.Text, "delete from " & FullTableName("podetpgm") & " where order_no = @OrderNo", OrderNoParameters(poOrderNo))
        End If

    End Sub

    Private Function OrderNoParameters(ByVal poOrderNo As String) As Spring.Data.Common.IDbParameters
        Dim myParamBuilder As Spring.Data.Common.IDbParametersBuilder = CreateDbParametersBuilder()
        myParamBuilder.Create.Name("OrderNo").Type(DbType.String).Value(poOrderNo)
        Return myParamBuilder.GetParameters
    End Function

    ''' <summary>
    ''' Builds the podetpgm INSERT with positional placeholders. Its twelve columns are in the same
    ''' order as the parameters in CreateParametersPG.
    ''' </summary>
    Private Function InsertSqlPG() As String

        Dim strSql As String = "INSERT INTO " & FullTableName("podetpgm") & " ( analysis_a,analysis_b,analysis_c,analysis_d,analysis_e,analysis_f,delivery_qty_tol,invoice_price_tol,invoice_qty_tol,invoice_value_tol,order_line_no,order_no)"
        strSql = strSql & " VALUES ( ?,?,?,?,?,?,?,?,?,?,?,?)"

        Return strSql
    End Function

    ''' <summary>
    ''' Declares the podetpgm parameters in column order. The analysis codes are 10 characters, and
    ''' the four tolerances are stored as strings of up to 30 characters.
    ''' </summary>
    Private Function CreateParametersPG() As Spring.Data.Common.IDbParameters
        Dim myParamBuilder As Spring.Data.Common.IDbParametersBuilder = CreateDbParametersBuilder()
        With myParamBuilder

            .Create.Name("analysis_a").Type(DbType.String).Size(10)
            .Create.Name("analysis_b").Type(DbType.String).Size(10)
            .Create.Name("analysis_c").Type(DbType.String).Size(10)
            .Create.Name("analysis_d").Type(DbType.String).Size(10)
            .Create.Name("analysis_e").Type(DbType.String).Size(10)
            .Create.Name("analysis_f").Type(DbType.String).Size(10)
            .Create.Name("delivery_qty_tol").Type(DbType.String).Size(30)
            .Create.Name("invoice_price_tol").Type(DbType.String).Size(30)
            .Create.Name("invoice_qty_tol").Type(DbType.String).Size(30)
            .Create.Name("invoice_value_tol").Type(DbType.String).Size(30)
            .Create.Name("order_line_no").Type(DbType.String).Size(4)
            .Create.Name("order_no").Type(DbType.String).Size(10)

        End With
        Return myParamBuilder.GetParameters
    End Function

    ''' <summary>
    ''' Inserts the podetpgm row for one line, using the same convert, fill and execute order as
    ''' Save. The orderNumber argument is not read. The key comes from
    ''' poDetailDTO.POOrderDTO.OrderNumber.
    ''' </summary>
    Private Sub InsertRowPG(ByRef orderNumber As String, ByRef poDetailDTO As PODetailDTO)
        Try
            'initial create
            Dim params As Spring.Data.Common.IDbParameters = CreateParametersPG()
            Dim insertQuery As String = ConvertParameterString(InsertSqlPG(), params)
            SetParametersPG(params, poDetailDTO)
            AdoTemplate.ExecuteScalar(CommandType.Text, insertQuery, params)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Copies the six analysis codes, the four tolerances and the line key into the podetpgm
    ''' parameters.
    ''' </summary>
    Private Sub SetParametersPG(ByVal params As Spring.Data.Common.IDbParameters, ByVal poDetailDTO As PODetailDTO)
        With params
            ' set the values 
            .Item("@analysis_a").Value = poDetailDTO.AnalysisA
            .Item("@analysis_b").Value = poDetailDTO.AnalysisB
            .Item("@analysis_c").Value = poDetailDTO.AnalysisC
            .Item("@analysis_d").Value = poDetailDTO.AnalysisD
            .Item("@analysis_e").Value = poDetailDTO.AnalysisE
            .Item("@analysis_f").Value = poDetailDTO.AnalysisF
            .Item("@delivery_qty_tol").Value = poDetailDTO.ReceiptQtyTolerance
            .Item("@invoice_price_tol").Value = poDetailDTO.InvoicePriceTolerance
            .Item("@invoice_qty_tol").Value = poDetailDTO.InvoiceQtyTolerance
            .Item("@invoice_value_tol").Value = poDetailDTO.InvoiceLineValueTolerance
            .Item("@order_line_no").Value = poDetailDTO.OrderLineNoData
            .Item("@order_no").Value = poDetailDTO.POOrderDTO.OrderNumber

        End With
    End Sub

#End Region
    ''' <summary>
    ''' Writes the received and ordered quantities, the status and the expected costs back to one
    ''' line. When Sage500Version is 6 or later, the update matches the rowstamp the DTO was read
    ''' with, so a change made by someone else since then affects zero rows. Zero rows, for whatever
    ''' reason, raises POReceiptPOUpdateConcurrencyException.
    ''' </summary>
    Public Sub UpdateForReceipt(ByVal poDetailDTO As PODetailDTO) Implements IPODetailDAO.UpdateForReceipt
        Dim sql As String

        Dim myParamBuilder As Spring.Data.Common.IDbParametersBuilder = CreateDbParametersBuilder()
        With myParamBuilder
            ' The order number is trimmed of trailing spaces before it is bound, while the line
            ' number uses the padded OrderLineNoData.
            .Create.Name("OrderNo").Type(DbType.String).Value(poDetailDTO.POOrderDTO.OrderNumber.TrimEnd)
            .Create.Name("LineNo").Type(DbType.String).Value(poDetailDTO.OrderLineNoData)
            If SageConfig.Sage500Version >= 6 Then
                .Create.Name("RowStamp").Type(DbType.Binary).Value(poDetailDTO.RowStamp)
            End If
        End With

        Dim updParams As Spring.Data.Common.IDbParameters = myParamBuilder.GetParameters


        ' Numbers are embedded as SQL literals in invariant culture, so 1234.5 is written as
        ' "1234.5" and not "1234,5" under a comma-decimal locale. Status has each single quote
        ' doubled to stay inside its quoted literal. Every .Value here needs the nullable quantity
        ' or cost to have a value, or it throws before any SQL runs.
        With poDetailDTO
            sql = " update " & FullTableName("podetm") &
                   " set tran_recd_qty=" & Convert.ToString(.QtyReceived.Transaction.Value, CultureInfo.InvariantCulture) &
                   " ,tran_order_qty=" & Convert.ToString(.QtyOrdered.Transaction.Value, CultureInfo.InvariantCulture) &
                   " ,qty_received=" & Convert.ToString(.QtyReceived.Stock.Value, CultureInfo.InvariantCulture) &
                   " ,qty_ordered=" & Convert.ToString(.QtyOrdered.Stock.Value, CultureInfo.InvariantCulture) &
                   " ,unalloc_qty = " & Convert.ToString(.QtyReceived.Stock.Value, CultureInfo.InvariantCulture) &
                   " ,status='" & Replace(.Status, "'", "''") &
                   "' ,local_expect_cost=" & Convert.ToString(.ActualPrice.BaseCosts.Stock.Value, CultureInfo.InvariantCulture) &
                   " ,local_total_expect=" & Convert.ToString(.ActualPrice.BaseValue, CultureInfo.InvariantCulture) &
                   " ,foreign_exp_cost=" & Convert.ToString(.ActualPrice.SupplierCurrencyCosts.Stock.Value, CultureInfo.InvariantCulture) &
                   " ,foreign_total_exp=" & Convert.ToString(.ActualPrice.SupplierCurrencyValue, CultureInfo.InvariantCulture) &
                   " where order_no= @OrderNo and order_line_no = @LineNo "
        End With

        ' The leading space needed before "and" is already at the end of the WHERE clause above.
        If SageConfig.Sage500Version >= 6 Then
            sql = sql & "and rowstamp = @RowStamp"
        End If

        ' Before version 6, a zero-row result can only mean that the order and line key matched
        ' nothing.
        If AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, myParamBuilder.GetParameters) = 0 Then
            Throw New POReceiptPOUpdateConcurrencyException(poDetailDTO.POOrderDTO.OrderNumber, poDetailDTO.OrderLineNo)
        End If

    End Sub
    ''' <summary>
    ''' Reads the rowstamp of one line, with the line number padded as in GetOrderLines, for
    ''' comparison by UpdateForReceipt's version-6 check. The scalar result is returned as Byte(),
    ''' and it is Nothing when no row matches.
    ''' </summary>
    Public Function GetRowStamp(ByVal orderNo As String, ByVal lineNo As Integer) As Byte() Implements IPODetailDAO.GetRowStamp

        Dim myParamBuilder As Spring.Data.Common.IDbParametersBuilder = CreateDbParametersBuilder()
        With myParamBuilder
            .Create.Name("OrderNo").Type(DbType.String).Value(orderNo)
            .Create.Name("LineNo").Type(DbType.String).Value(String.Format("{0, 4}", lineNo))
        End With

        Dim sql As String = "select rowstamp from " & FullTableName("podetm") & " where order_no= @OrderNo and order_line_no = @LineNo "

        Return AdoTemplate.ExecuteScalar(CommandType.Text, sql, myParamBuilder.GetParameters)

    End Function


    ''' <summary>
    ''' Lists the warehouse, the product and the on_order_qty value for every detail line of an
    ''' order. An order with no lines gives an empty list, not Nothing.
    ''' </summary>
    Public Function OrderedQuantity(ByVal orderNo As String) As List(Of POOStockDTO) Implements IPODetailDAO.OrderedQuantity

        Dim dtos As New List(Of POOStockDTO)
        Dim sSQL As String = "select * from " & FullTableName("podetm") & " where order_no = @OrderNo"

        Dim dataSet As DataSet = AdoTemplate.DataSetCreateWithParams(CommandType.Text, sSQL, OrderNoParameters(orderNo))

        If dataSet.Tables(0).Rows.Count > 0 Then
            For Each row As DataRow In dataSet.Tables(0).Rows
                dtos.Add(BuildDTO(row))
            Next
        End If

        Return dtos

    End Function

    ''' <summary>
    ''' Maps one podetm row to a POOStockDTO. Warehouse and product have trailing padding trimmed,
    ''' and on_order_qty goes to AdjustOnOrderQty.
    ''' </summary>
    Private Function BuildDTO(ByVal row As DataRow) As POOStockDTO

        Dim oPOOStockDTO As New POOStockDTO

        With oPOOStockDTO
            .Warehouse = row("warehouse").ToString.TrimEnd
            .Product = row("product").ToString.TrimEnd
            ' CDbl throws on a DBNull value, so each row needs an on_order_qty value.
            .AdjustOnOrderQty = CDbl(row("on_order_qty"))
        End With
        Return oPOOStockDTO

    End Function

End Class
