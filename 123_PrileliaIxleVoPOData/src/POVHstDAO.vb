' Keeps the povhstm history rows, which are keyed by order number, order line and sequence number.
' Save finds the line's highest sequence_no and adds one. It then binds every DTO field once and
' retries the insert with the next number whenever a duplicate key is reported. GetData pads the
' line and sequence to four characters to match the stored text, and BuildDTO maps the row back
' into a POVHstDTO. InsertSql's column order and CreateParameters' parameter order must stay in
' step, because the insert uses positional placeholders.
Imports System.Data.SqlClient
Imports Prilelia.IxleVo.Distribution.Types.Receipts
Imports System.Data
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Common.Types
''' <summary>
''' All database access goes through SageBaseDAO helpers: the parameter builders,
''' ConvertParameterString, FullTableName, AdoTemplate, GetData, and CurrentParams with its
''' Set*Param helpers.
''' </summary>
Public Class POVHstDAO
    Inherits Prilelia.IxleVo.Common.Data.SageBaseDAO
    Implements IPOVHstDAO

    ''' <summary>
    ''' Ties the DAO to the purchase order processing module in the base class, which FullTableName
    ''' and the templates below then use.
    ''' </summary>
    Public Sub New()
        MyBase.New(SageModules.PurchaseOrderProcessing)
    End Sub

#Region " Public Methods "
    ''' <summary>
    ''' .Save - Save a new record to the povhstm file
    ''' </summary>
    ''' <param name="poVHstDTO">The POVHstDTO record to be saved</param>
    ''' <remarks></remarks>
    Public Sub Save(ByRef poVHstDTO As Prilelia.IxleVo.Distribution.Types.Receipts.POVHstDTO) Implements IPOVHstDAO.Save

        ' Create the parameter collection and get the SQL insert string
        Dim params As Spring.Data.Common.IDbParameters = CreateParameters()
        ' The insert text has positional ? markers, so it is converted together with the parameter
        ' collection built just above.
        Dim sql As String = ConvertParameterString(InsertSql(), params)

        ' Need to allow for there being the possibility that the record has already
        ' saved - perhaps because of a previous unsucessful attempt to post a
        ' purcahse recept. This situation can cause a duplicate key error when a
        ' new record is added.
        ' By careful multiple retries, checking for duplicates and updating the sequence_no
        '  we can avoid this. We do, however have a limit to the number of retries,
        ' as sanity check - because it should not really be necessary more than once.

        Dim recordSaved As Boolean
        Dim sqlGet As String
        Dim sequenceNumber As Integer
        ' Receives the raw MAX result: DBNull when the line has no history yet, otherwise the
        ' highest stored sequence_no.
        Dim NextAvailableVHDetailNo As Object

        With New Spring.Data.Common.DbParametersBuilder(DbProvider)

            ' Both keys are bound as strings to match the text key columns; POLineNumberData is
            ' also the value SetParameters binds to order_line_no, so the lookup matches what is
            ' inserted.
            .Create.Name("PONumber").Type(DbType.String).Value(poVHstDTO.PONumber)
            .Create.Name("OrderLineNumber").Type(DbType.String).Value(poVHstDTO.POLineNumberData)

            ' Sequence numbers run per order line, so MAX is taken only over rows with this order
            ' and line.
            sqlGet = String.Format("select MAX(sequence_no) from {0} where order_no=@PONumber and order_line_no=@OrderLineNumber", FullTableName("povhstm"))
            NextAvailableVHDetailNo = AdoTemplate.ExecuteScalar(CommandType.Text, sqlGet, .GetParameters)
        End With
        ' With no rows, MAX yields NULL, which comes back as DBNull, and numbering starts at 1; if
        ' the highest stored value is 3, the first attempt uses 4.
        If IsDBNull(NextAvailableVHDetailNo) Then
            sequenceNumber = 1
        Else
            ' CType uses VB conversion, so a padded text value such as "   3" becomes 3.
            sequenceNumber = CType(NextAvailableVHDetailNo, Integer) + 1
        End If

        ' Save the record
        SetParameters(params, poVHstDTO)

        Do Until recordSaved

            ' The DTO is updated before binding, so SequenceNumberData gives the number being
            ' tried, and after success the caller's DTO holds the number actually stored.
            poVHstDTO.SequenceNumber = sequenceNumber
            params("@sequence_no").Value = poVHstDTO.SequenceNumberData

            Try
                ' Set before the insert so that a successful insert ends the loop; only the
                ' duplicate-key catch clears it again.
                recordSaved = True
                ' The scalar result is ignored; the call is made only to run the insert.
                AdoTemplate.ExecuteScalar(CommandType.Text, sql, params)
            Catch dbexp As Spring.Data.DuplicateKeyException
                ' This sequence_no already exists for the line, for example when another save for
                ' the same line inserted it after the MAX lookup; the loop then tries the next
                ' number.
                recordSaved = False
            Catch expSave As Exception
                ' Any other failure ends the retries at once, with the original error kept as the
                ' inner exception.
                Throw New DataException("Error saving povhstdm", expSave)
            End Try

            ' Only a duplicate key moves on. This caps the retries: once the next number reaches
            ' 99999 a DataException is thrown and no further insert is attempted.
            If Not recordSaved Then
                sequenceNumber += 1
                If Not sequenceNumber < 99999 Then
                    'Throw App exception - there is a limit to the number of child povhstm lines
                    Throw New System.Data.DataException("No more sequence numbers available for povhstdm")
                End If
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Binds every insert parameter except sequence_no, which Save sets per attempt. CurrentParams
    ''' is assigned first because the Set*Param helpers write into it.
    ''' </summary>
    Private Sub SetParameters(ByVal params As Spring.Data.Common.IDbParameters, ByVal oPOVHstDTO As POVHstDTO)
        With params
            CurrentParams = params
            SetStringParam("accruals_reversed", oPOVHstDTO.AccrualsReversed)
            SetStringParam("analysis_a", oPOVHstDTO.AnalysisA)
            SetStringParam("analysis_b", oPOVHstDTO.AnalysisB)
            SetStringParam("analysis_c", oPOVHstDTO.AnalysisC)
            SetStringParam("analysis_d", oPOVHstDTO.AnalysisD)
            SetStringParam("analysis_e", oPOVHstDTO.AnalysisE)
            SetStringParam("analysis_f", oPOVHstDTO.AnalysisF)
            SetStringParam("auth_method", oPOVHstDTO.AuthMethod)
            ' POCurrency is the parameter created for the currency column; BuildDTO reads the
            ' column back under its own name, currency.
            SetStringParam("POCurrency", oPOVHstDTO.pOcurrency)
            SetDoubleParam("delivery_qty", oPOVHstDTO.DeliveryQty)
            SetDoubleParam("delivery_qty_tol", oPOVHstDTO.DeliveryQtyTol)
            ' The decimal-place counts are Integers on the DTO but go in as one-character strings;
            ' BuildDTO turns them back with ConvertStringFldToInt.
            SetStringParam("dp_currency", CStr(oPOVHstDTO.CurrencyDecimalPlaces))
            SetStringParam("dp_unit", CStr(oPOVHstDTO.UnitDecimalPlaces))
            SetDoubleParam("grni_accrued", oPOVHstDTO.GRNIAccrued)
            SetDateParam("history_date", (oPOVHstDTO.HistoryDate))
            SetStringParam("history_type", oPOVHstDTO.HistoryType)
            SetStringParam("invoice", oPOVHstDTO.invoice)
            SetDoubleParam("invoice_price", oPOVHstDTO.InvoicePrice)
            SetDoubleParam("invoice_qty", oPOVHstDTO.InvoiceQty)
            SetDoubleParam("invoice_rate", oPOVHstDTO.InvoiceRate)
            SetStringParam("invoice_seq_no", oPOVHstDTO.InvoiceSeqNo)
            SetStringParam("operator", oPOVHstDTO.CurrencyOperator)
            ' This is the same POLineNumberData value that Save uses in its MAX lookup.
            SetStringParam("order_line_no", oPOVHstDTO.POLineNumberData)
            SetStringParam("order_no", oPOVHstDTO.PONumber)
            SetDoubleParam("order_price", oPOVHstDTO.OrderPrice)
            SetDoubleParam("order_rate", oPOVHstDTO.OrderRate)
            SetDoubleParam("pev_accrued", oPOVHstDTO.PEVAccrued)
            SetDoubleParam("pev_realised", oPOVHstDTO.PEVRealised)
            SetDoubleParam("plan_rate", oPOVHstDTO.PlanRate)
            SetDoubleParam("ppv_accrued", oPOVHstDTO.PPVAccrued)
            SetDoubleParam("ppv_realised", oPOVHstDTO.PPVRealised)
            SetDoubleParam("pqv_realised", oPOVHstDTO.PQVRealised)
            SetStringParam("product", oPOVHstDTO.product)
            SetStringParam("receipt_no", oPOVHstDTO.ReceiptNo)
            SetDoubleParam("receipt_qty", oPOVHstDTO.ReceiptQty)
            SetDoubleParam("receipt_rate", oPOVHstDTO.ReceiptRate)
            SetStringParam("receipt_seq_no", oPOVHstDTO.ReceiptSeqNo)
            SetDoubleParam("std_cost_local", oPOVHstDTO.StandardCostLocal)
            SetStringParam("supplier", oPOVHstDTO.supplier)
            SetStringParam("unit_code", oPOVHstDTO.UnitCode)
            SetStringParam("warehouse", oPOVHstDTO.warehouse)
        End With
    End Sub
    ''' <summary>
    ''' Returns Nothing when no row matches the three keys, otherwise a DTO built from the first
    ''' row.
    ''' </summary>
    Public Function GetData(ByVal orderNo As String, ByVal orderLineNo As Integer, ByVal sequenceNo As Integer) As Distribution.Types.Receipts.POVHstDTO Implements IPOVHstDAO.GetData
        Dim sql As String = String.Format("select * from {0} where order_no=@order_no and order_line_no=@order_line_no and sequence_no=@sequence_no", FullTableName("povhstm"))
        Dim sOrderLineNo As String = String.Format("{0, 4}", orderLineNo)
        Dim sSequenceNo As String = String.Format("{0, 4}", sequenceNo)
        Dim params As IDataParameter() = {CreateStringParameter("order_no", orderNo), _
                                          CreateStringParameter("order_line_no", sOrderLineNo), _
                                          CreateStringParameter("sequence_no", sSequenceNo)}

        ' The base GetData runs the query; results are read from its first table.
        Dim ds As DataSet = MyBase.GetData(sql, params)

        If ds.Tables(0).Rows.Count = 0 Then
            Return Nothing
        Else
            Return BuildDTO(ds.Tables(0).Rows(0))
        End If
    End Function
    ''' <summary>
    ''' The overload is chosen by the target's type. When a DTO property is passed ByRef, VB copies
    ''' its value in and writes the result back after the call, which is how BuildDTO fills
    ''' properties. TrimEnd strips fixed-width padding, so "ABC   " becomes "ABC".
    ''' </summary>
    Private Sub GetParam(ByVal dr As DataRow, ByVal fldName As String, ByRef dtoProperty As String)
        dtoProperty = dr.Field(Of String)(fldName).TrimEnd
    End Sub
    Private Sub GetParam(ByVal dr As DataRow, ByVal fldName As String, ByRef dtoProperty As Double)
        dtoProperty = dr.Field(Of Double)(fldName)
    End Sub
    Private Sub GetParam(ByVal dr As DataRow, ByVal fldName As String, ByRef dtoProperty As DateTime)
        dtoProperty = dr.Field(Of DateTime)(fldName)
    End Sub
    Private Sub GetParam(ByVal dr As DataRow, ByVal fldName As String, ByRef dtoProperty As Integer)
        dtoProperty = dr.Field(Of Integer)(fldName)
    End Sub
    ''' <summary>
    ''' Used for columns stored as text but held as Integer on the DTO; the delegate does the
    ''' conversion.
    ''' </summary>
    Private Sub GetParam(ByVal dr As DataRow, ByVal fldName As String, ByRef dtoProperty As Integer, ByVal convPtr As Func(Of String, Integer))
        Dim stringVal As String = dr.Field(Of String)(fldName)
        dtoProperty = convPtr.Invoke(stringVal)
    End Sub
    ''' <summary>
    ''' VB conversion accepts surrounding spaces, so "   7" gives 7; non-numeric text throws
    ''' InvalidCastException.
    ''' </summary>
    Private Function ConvertStringFldToInt(ByVal stringVal As String) As Integer
        Return CType(stringVal, Integer)
    End Function
    ''' <summary>
    ''' Reads each povhstm column by name into a new POVHstDTO, the reverse of SetParameters.
    ''' </summary>
    Private Function BuildDTO(ByVal dr As DataRow) As POVHstDTO
        Dim oPOVHstDTO As New POVHstDTO
        GetParam(dr, "accruals_reversed", oPOVHstDTO.AccrualsReversed)
        GetParam(dr, "analysis_a", oPOVHstDTO.AnalysisA)
        GetParam(dr, "analysis_b", oPOVHstDTO.AnalysisB)
        GetParam(dr, "analysis_c", oPOVHstDTO.AnalysisC)
        GetParam(dr, "analysis_d", oPOVHstDTO.AnalysisD)
        GetParam(dr, "analysis_e", oPOVHstDTO.AnalysisE)
        GetParam(dr, "analysis_f", oPOVHstDTO.AnalysisF)
        GetParam(dr, "auth_method", oPOVHstDTO.AuthMethod)
        GetParam(dr, "currency", oPOVHstDTO.pOcurrency)
        GetParam(dr, "delivery_qty", oPOVHstDTO.DeliveryQty)
        GetParam(dr, "delivery_qty_tol", oPOVHstDTO.DeliveryQtyTol)
        GetParam(dr, "dp_currency", oPOVHstDTO.CurrencyDecimalPlaces, AddressOf ConvertStringFldToInt)
        GetParam(dr, "dp_unit", oPOVHstDTO.UnitDecimalPlaces, AddressOf ConvertStringFldToInt)
        GetParam(dr, "grni_accrued", oPOVHstDTO.GRNIAccrued)
        GetParam(dr, "history_date", oPOVHstDTO.HistoryDate)
        GetParam(dr, "history_type", oPOVHstDTO.HistoryType)
        GetParam(dr, "invoice", oPOVHstDTO.invoice)
        GetParam(dr, "invoice_price", oPOVHstDTO.InvoicePrice)
        GetParam(dr, "invoice_qty", oPOVHstDTO.InvoiceQty)
        GetParam(dr, "invoice_rate", oPOVHstDTO.InvoiceRate)
        GetParam(dr, "invoice_seq_no", oPOVHstDTO.InvoiceSeqNo)
        GetParam(dr, "operator", oPOVHstDTO.CurrencyOperator)
        ' The line number is read into POLineNumber, converted from text, while Save binds
        ' POLineNumberData.
        GetParam(dr, "order_line_no", oPOVHstDTO.POLineNumber, AddressOf ConvertStringFldToInt)
        GetParam(dr, "order_no", oPOVHstDTO.PONumber)
        GetParam(dr, "order_price", oPOVHstDTO.OrderPrice)
        GetParam(dr, "order_rate", oPOVHstDTO.OrderRate)
        GetParam(dr, "pev_accrued", oPOVHstDTO.PEVAccrued)
        GetParam(dr, "pev_realised", oPOVHstDTO.PEVRealised)
        GetParam(dr, "plan_rate", oPOVHstDTO.PlanRate)
        GetParam(dr, "ppv_accrued", oPOVHstDTO.PPVAccrued)
        GetParam(dr, "ppv_realised", oPOVHstDTO.PPVRealised)
        GetParam(dr, "pqv_realised", oPOVHstDTO.PQVRealised)
        GetParam(dr, "product", oPOVHstDTO.product)
        GetParam(dr, "receipt_no", oPOVHstDTO.ReceiptNo)
        GetParam(dr, "receipt_qty", oPOVHstDTO.ReceiptQty)
        GetParam(dr, "receipt_rate", oPOVHstDTO.ReceiptRate)
        GetParam(dr, "receipt_seq_no", oPOVHstDTO.ReceiptSeqNo)
        GetParam(dr, "std_cost_local", oPOVHstDTO.StandardCostLocal)
        GetParam(dr, "supplier", oPOVHstDTO.supplier)
        GetParam(dr, "unit_code", oPOVHstDTO.UnitCode)
        GetParam(dr, "warehouse", oPOVHstDTO.warehouse)
        ' Read back from text, so the DTO's SequenceNumber equals the key GetData searched on.
        GetParam(dr, "sequence_no", oPOVHstDTO.SequenceNumber, AddressOf ConvertStringFldToInt)
        Return oPOVHstDTO
    End Function
    ''' <summary>
    ''' .Delete - Delete the record for a parent order
    ''' </summary>
    ''' <param name="sPONumber">Number of the PO order</param>
    ''' <remarks></remarks>
    Public Sub DeleteForOrder(ByRef sPONumber As String) Implements IPOVHstDAO.DeleteForOrder
        ' Removes every history row for the order, across all its lines and sequences; a Nothing
        ' order number is replaced with String.Empty before binding.
        With New Spring.Data.Common.DbParametersBuilder(DbProvider)
            .Create.Name("PONumber").Type(DbType.String).Value(If(sPONumber, String.Empty))
            ' The affected row count is not checked, so deleting zero rows is not an error.
            AdoTemplate.ExecuteNonQuery(CommandType.Text, "delete from " + FullTableName("povhstm") + " where order_no = @PONumber", .GetParameters)
        End With
    End Sub

#End Region

#Region " Private Methods "
    ''' <summary>
    ''' .InsertSql - Create the SQL string for posting the povhstm record
    ''' </summary>
    ''' <returns>The SQL (as a string with parameter placeolders required to do the
    ''' insert</returns>
    ''' <remarks></remarks>
    Private Function InsertSql() As String
        ' Builds the insert text with its column list fixed in order.
        Dim sql As String
        sql = "INSERT INTO " & FullTableName("povhstm") &
            " ( accruals_reversed,analysis_a,analysis_b" &
            ",analysis_c,analysis_d,analysis_e,analysis_f" &
            ",auth_method,currency,delivery_qty,delivery_qty_tol" &
            ",dp_currency,dp_unit,grni_accrued,history_date,history_type,invoice,invoice_price" &
            ",invoice_qty,invoice_rate,invoice_seq_no,operator,order_line_no" &
            ",order_no,order_price,order_rate,pev_accrued,pev_realised" &
            ",plan_rate,ppv_accrued,ppv_realised,pqv_realised,product" &
            ",receipt_no,receipt_qty,receipt_rate,receipt_seq_no,sequence_no" &
            ",std_cost_local,supplier,unit_code,warehouse)"
        ' Placeholders bind by position: a new column needs a marker here and a parameter at the
        ' same position in CreateParameters.
        sql = sql & " VALUES ( ?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,? ,?)"

        Return sql
    End Function

    ''' <summary>
    ''' .CreateParameters - create and return the paramaters needed by the
    ''' InsertSql SQL statement
    ''' </summary>
    ''' <returns>The parameter collection for the inserSQL() SQL statement</returns>
    ''' <remarks></remarks>
    Private Function CreateParameters() As Spring.Data.Common.IDbParameters
        ' Create parameters to match the SQL statement
        Dim pb As Spring.Data.Common.IDbParametersBuilder = CreateDbParametersBuilder()

        ' Creation order mirrors InsertSql's column list, and the names are the ones SetParameters
        ' and Save look up; the sizes are the column text widths.
        With pb
            .Create().Name("accruals_reversed").Type(DbType.String).Size(1)
            .Create().Name("analysis_a").Type(DbType.String).Size(10)
            .Create().Name("analysis_b").Type(DbType.String).Size(10)
            .Create().Name("analysis_c").Type(DbType.String).Size(10)
            .Create().Name("analysis_d").Type(DbType.String).Size(10)
            .Create().Name("analysis_e").Type(DbType.String).Size(10)
            .Create().Name("analysis_f").Type(DbType.String).Size(10)
            .Create().Name("auth_method").Type(DbType.String).Size(1)
            ' Fills the currency column, ninth in InsertSql.
            .Create().Name("POCurrency").Type(DbType.String).Size(3)
            .Create().Name("delivery_qty").Type(DbType.Double)
            .Create().Name("delivery_qty_tol").Type(DbType.Double)
            .Create().Name("dp_currency").Type(DbType.String).Size(1)
            .Create().Name("dp_unit").Type(DbType.String).Size(1)
            .Create().Name("grni_accrued").Type(DbType.Double)
            .Create().Name("history_date").Type(DbType.Date)
            .Create().Name("history_type").Type(DbType.String).Size(3)
            .Create().Name("invoice").Type(DbType.String).Size(10)
            .Create().Name("invoice_price").Type(DbType.Double)
            .Create().Name("invoice_qty").Type(DbType.Double)
            .Create().Name("invoice_rate").Type(DbType.Double)
            .Create().Name("invoice_seq_no").Type(DbType.String).Size(4)
            .Create().Name("operator").Type(DbType.String).Size(1)
            ' Like sequence_no, this is a four-character string, the same width GetData pads to.
            .Create().Name("order_line_no").Type(DbType.String).Size(4)
            .Create().Name("order_no").Type(DbType.String).Size(10)
            .Create().Name("order_price").Type(DbType.Double)
            .Create().Name("order_rate").Type(DbType.Double)
            .Create().Name("pev_accrued").Type(DbType.Double)
            .Create().Name("pev_realised").Type(DbType.Double)
            .Create().Name("plan_rate").Type(DbType.Double)
            .Create().Name("ppv_accrued").Type(DbType.Double)
            .Create().Name("ppv_realised").Type(DbType.Double)
            .Create().Name("pqv_realised").Type(DbType.Double)
            .Create().Name("product").Type(DbType.String).Size(20)
            .Create().Name("receipt_no").Type(DbType.String).Size(6)
            .Create().Name("receipt_qty").Type(DbType.Double)
            .Create().Name("receipt_rate").Type(DbType.Double)
            .Create().Name("receipt_seq_no").Type(DbType.String).Size(6)
            .Create().Name("sequence_no").Type(DbType.String).Size(4)
            .Create().Name("std_cost_local").Type(DbType.Double)
            .Create().Name("supplier").Type(DbType.String).Size(8)
            .Create().Name("unit_code").Type(DbType.String).Size(10)
            .Create().Name("warehouse").Type(DbType.String).Size(2)
        End With

        Return pb.GetParameters

    End Function
#End Region

End Class
