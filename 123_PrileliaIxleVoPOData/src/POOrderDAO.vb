' Reads and writes purchase order headers held in poheadm, together with an optional fax row in
' poheadx1m and a project row in pohdpjm that is only used when the PR_INSTAL setting is on. Save
' writes the extra rows first and then the header. It builds the header parameters with
' CreateParameters and fills them from the DTO in SetParameters. BuildDTO maps a header row back
' into a DTO using the same column-to-property pairing in reverse. GetOrder reads the header and
' then hands the DTO to the injected PODetailDAO to add lines, while GetOpenOrdersAndDetails lets
' a result-set extractor build headers and lines from one query. The listing methods return DTOs
' that carry only the order number.
Imports Spring.Data
Imports Spring.Data.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Prilelia.API.Types
Imports Prilelia.DTO.Base
Imports Prilelia.API.Framework

Public Class POOrderDAO
    Inherits SageBaseDAO
    Implements IPOOrderDAO

#Region " Variables "
    ''' <summary>
    ''' Detail DAO assigned from outside through PODetailDAO. GetOrder uses it only when line
    ''' numbers are passed, so it must be set before lines are requested.
    ''' </summary>
    Private _poDetailDAO As IPODetailDAO
#End Region

    Public Sub New()
        MyBase.New(SageModules.SE)
    End Sub

#Region " Properties "

    Public Property PODetailDAO() As IPODetailDAO Implements IPOOrderDAO.PODetailDAO
        Get
            Return _poDetailDAO
        End Get
        Set(ByVal Value As IPODetailDAO)
            _poDetailDAO = Value
        End Set
    End Property

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Builds the header INSERT with 45 columns and positional placeholders. Save passes this text
    ''' and the parameters from CreateParameters through ConvertParameterString before running it,
    ''' so a new column must be added here, in CreateParameters and in SetParameters.
    ''' </summary>
    Private Function InsertSql() As String
        Dim sSQL, sParams As String
        sSQL = "INSERT INTO " & FullTableName("poheadm") & "( " & "address1,address2,address3,address4,address5,alpha,amend_req_no,buyer_id,committed_flag,committed_year,currency,date_completed,date_entered,date_required,delivery_address1,delivery_address2,delivery_address3,delivery_address4,delivery_address5,delivery_address6,discount_category,exchange_rate,firm_planned,hold_indicator,last_grn_date,last_inv_log_date,memo1,memo2,mrp_included,nl_company,order_no,orig_paper_req_no,orig_req_id,orig_req_no,parent_order,pl_company,price_list,spare,status,supplier,supplier_ref,tran_code1,tran_code2,tran_code3,vat_type" & ")"
        sParams = " VALUES ( ?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,? ,?,?,?,?)"
        InsertSql = sSQL & sParams
    End Function

    ''' <summary>
    ''' Declares one typed parameter per column of InsertSql, in the same order, with string lengths
    ''' such as 10 for order_no and 20 for supplier_ref. No values are set here; SetParameters fills
    ''' them afterwards.
    ''' </summary>
    Private Function CreateParameters() As IDbParameters

        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            .Create().Name("address1").Type(DbType.String).Size(32)
            .Create().Name("address2").Type(DbType.String).Size(32)
            .Create().Name("address3").Type(DbType.String).Size(32)
            .Create().Name("address4").Type(DbType.String).Size(32)
            .Create().Name("address5").Type(DbType.String).Size(32)
            .Create().Name("alpha").Type(DbType.String).Size(8)
            .Create().Name("amend_req_no").Type(DbType.String).Size(10)
            .Create().Name("buyer_id").Type(DbType.String).Size(8)
            .Create().Name("committed_flag").Type(DbType.String).Size(1)
            .Create().Name("committed_year").Type(DbType.String).Size(1)
            .Create().Name("currency").Type(DbType.String).Size(3)
            .Create().Name("date_completed").Type(DbType.Date)
            .Create().Name("date_entered").Type(DbType.Date)
            .Create().Name("date_required").Type(DbType.Date)
            .Create().Name("delivery_address1").Type(DbType.String).Size(32)
            .Create().Name("delivery_address2").Type(DbType.String).Size(32)
            .Create().Name("delivery_address3").Type(DbType.String).Size(32)
            .Create().Name("delivery_address4").Type(DbType.String).Size(32)
            .Create().Name("delivery_address5").Type(DbType.String).Size(32)
            .Create().Name("delivery_address6").Type(DbType.String).Size(32)
            .Create().Name("discount_category").Type(DbType.String).Size(4)
            ' exchange_rate is the only numeric parameter; the other non-string parameters are all
            ' dates.
            .Create().Name("exchange_rate").Type(DbType.Double)
            .Create().Name("firm_planned").Type(DbType.String).Size(1)
            .Create().Name("hold_indicator").Type(DbType.String).Size(1)
            .Create().Name("last_grn_date").Type(DbType.Date)
            .Create().Name("last_inv_log_date").Type(DbType.Date)
            .Create().Name("memo1").Type(DbType.String).Size(10)
            .Create().Name("memo2").Type(DbType.String).Size(10)
            .Create().Name("mrp_included").Type(DbType.String).Size(1)
            .Create().Name("nl_company").Type(DbType.String).Size(16)
            .Create().Name("order_no").Type(DbType.String).Size(10)
            .Create().Name("orig_paper_req_no").Type(DbType.String).Size(10)
            .Create().Name("orig_req_id").Type(DbType.String).Size(8)
            .Create().Name("orig_req_no").Type(DbType.String).Size(10)
            .Create().Name("parent_order").Type(DbType.String).Size(10)
            .Create().Name("pl_company").Type(DbType.String).Size(8)
            .Create().Name("price_list").Type(DbType.String).Size(3)
            .Create().Name("spare").Type(DbType.String).Size(14)
            .Create().Name("status").Type(DbType.String).Size(1)
            .Create().Name("supplier").Type(DbType.String).Size(8)
            .Create().Name("supplier_ref").Type(DbType.String).Size(20)
            .Create().Name("tran_code1").Type(DbType.String).Size(10)
            .Create().Name("tran_code2").Type(DbType.String).Size(10)
            .Create().Name("tran_code3").Type(DbType.String).Size(10)
            .Create().Name("vat_type").Type(DbType.String).Size(10)
        End With
        Return builder.GetParameters()

    End Function

    ''' <summary>
    ''' Copies the DTO onto the parameters by name. Every parameter created by CreateParameters gets
    ''' a value, and some of those values are fixed rather than taken from the DTO.
    ''' </summary>
    Private Sub SetParameters(ByRef params As IDbParameters, ByVal poOrderDTO As POOrderDTO)

        With params
            ' The address columns are shifted by one: address1 holds the supplier's name, and
            ' address2 to address5 hold Address1 to Address4. BuildDTO reads them back the same
            ' way.
            params("@address1").Value = poOrderDTO.SuppliersName
            params("@address2").Value = poOrderDTO.Address1
            params("@address3").Value = poOrderDTO.Address2
            params("@address4").Value = poOrderDTO.Address3
            params("@address5").Value = poOrderDTO.Address4
            params("@alpha").Value = poOrderDTO.alpha
            params("@amend_req_no").Value = poOrderDTO.AmendReqNo
            params("@buyer_id").Value = poOrderDTO.BuyerID
            params("@committed_flag").Value = poOrderDTO.CommittedFlag
            params("@committed_year").Value = poOrderDTO.CommittedYear
            params("@currency").Value = poOrderDTO.PLCurrency

            ' A missing completion date is stored as database NULL rather than as a default date.
            If poOrderDTO.DateCompleted.HasValue = True Then
                params("@date_completed").Value = poOrderDTO.DateCompleted
            Else
                params("@date_completed").Value = DBNull.Value
            End If

            params("@date_entered").Value = poOrderDTO.OrderDate
            params("@date_required").Value = poOrderDTO.RequiredDate
            params("@delivery_address1").Value = poOrderDTO.DeliveryAddress1
            params("@delivery_address2").Value = poOrderDTO.DeliveryAddress2
            params("@delivery_address3").Value = poOrderDTO.DeliveryAddress3
            params("@delivery_address4").Value = poOrderDTO.DeliveryAddress4
            params("@delivery_address5").Value = poOrderDTO.DeliveryAddress5
            params("@delivery_address6").Value = poOrderDTO.DeliveryAddress6
            params("@discount_category").Value = poOrderDTO.DiscountCategory

            ' When there is no contract rate, an exchange rate of 0 is stored. BuildDTO later
            ' reads that 0 back into both ContractRate and ExchangeRate.
            If poOrderDTO.ContractRate.HasValue = True Then
                params("@exchange_rate").Value = poOrderDTO.ContractRate
            Else
                params("@exchange_rate").Value = 0
            End If

            params("@firm_planned").Value = poOrderDTO.FirmPlanned
            params("@hold_indicator").Value = poOrderDTO.HoldIndicator
            ' Both last-activity dates are set to today's local date at insert, whatever the DTO
            ' holds.
            params("@last_grn_date").Value = Now.Date
            params("@last_inv_log_date").Value = Now.Date
            params("@memo1").Value = poOrderDTO.Memo1
            params("@memo2").Value = poOrderDTO.Memo2
            params("@mrp_included").Value = poOrderDTO.MRPIncluded
            params("@nl_company").Value = poOrderDTO.NLCompany
            params("@order_no").Value = poOrderDTO.OrderNumber
            params("@orig_paper_req_no").Value = poOrderDTO.OriginalPaperReqNo
            params("@orig_req_id").Value = poOrderDTO.OriginalReqId
            params("@orig_req_no").Value = poOrderDTO.OriginalReqNo
            ' parent_order and spare are always written as empty strings, not taken from the DTO.
            params("@parent_order").Value = ""
            params("@pl_company").Value = poOrderDTO.PLCompany
            params("@price_list").Value = poOrderDTO.PriceList
            params("@spare").Value = ""
            params("@status").Value = poOrderDTO.Status
            params("@supplier").Value = poOrderDTO.Supplier
            params("@supplier_ref").Value = poOrderDTO.Reference
            params("@tran_code1").Value = poOrderDTO.Analysis1
            params("@tran_code2").Value = poOrderDTO.Analysis2
            params("@tran_code3").Value = poOrderDTO.Analysis3
            params("@vat_type").Value = poOrderDTO.VATType
        End With

    End Sub

    ''' <summary>
    ''' Builds a new single order_no parameter collection, sending Nothing as an empty string.
    ''' DeleteForOrder calls this once per statement, so each command gets its own collection.
    ''' </summary>
    Private Function CreateOrderNoParameters(ByVal orderNo As String) As IDbParameters
        Dim bldr As IDbParametersBuilder = Me.CreateDbParametersBuilder()
        bldr.Create().Name("order_no").Type(DbType.String).Value(If(orderNo, String.Empty))
        Return bldr.GetParameters()
    End Function

#End Region

    ''' <summary>
    ''' Writes the optional project row, then the optional fax row, then the header. A duplicate key
    ''' from any of these inserts becomes an exception naming the order number; any other exception
    ''' is rethrown unchanged.
    ''' </summary>
    Public Sub Save(ByRef poOrderDTO As POOrderDTO) Implements IPOOrderDAO.Save
        Try
            'For Project Accounting
            If SageConfig.GetBool("PR_INSTAL") = True And APIUtils.IsBlank(poOrderDTO.ProjectCode) = False Then
                InsertRowPOHDPJD(poOrderDTO)
            End If

            'For Store and Forward
            If APIUtils.IsBlank(poOrderDTO.Fax) = False Then
                InsertRowX1D(poOrderDTO)
            End If


            Dim params As IDbParameters = CreateParameters()
            Dim strSql As String = ConvertParameterString(InsertSql(), params)

            ' Set params that are the same for each insert
            SetParameters(params, poOrderDTO)

            ' ExecuteScalar runs the insert, and its return value is ignored.
            AdoTemplate.ExecuteScalar(CommandType.Text, strSql, params)

        Catch dupEx As Spring.Data.DuplicateKeyException
            Throw New Exception("Purchase Order: " & poOrderDTO.OrderNumber & " already exists ", dupEx)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the header and the fax row, and also the project row when PR_INSTAL is on, for one
    ''' order number. An order with no matching rows does not raise an error; each delete simply
    ''' affects nothing.
    ''' </summary>
    Public Sub DeleteForOrder(ByRef sPONumber As String) Implements IPOOrderDAO.DeleteForOrder
        AdoTemplate.ExecuteNonQuery(CommandType.Text, "delete from " & FullTableName("poheadm") & " where order_no = @order_no", CreateOrderNoParameters(sPONumber))
        AdoTemplate.ExecuteNonQuery(CommandType.Text, "delete from " & FullTableName("poheadx1m") & " where order_no = @order_no", CreateOrderNoParameters(sPONumber))
        If SageConfig.GetBool("PR_INSTAL") Then
            AdoTemplate.ExecuteNonQuery(CommandType.Text, "delete from " & FullTableName("pohdpjm") & " where order_no = @order_no", CreateOrderNoParameters(sPONumber))
        End If

    End Sub

    ''' <summary>
    ''' Looks up the order number in poheadm and returns True when at least one row comes back. A
    ''' Nothing order number is searched as an empty string.
    ''' </summary>
    Public Function CheckIfExists(ByRef orderNumber As String) As Boolean Implements IPOOrderDAO.CheckIfExists
        Dim OrderExists As Boolean = False
        Dim params(0) As IDataParameter
        Dim strSql As String = "select order_no from " & FullTableName("poheadm") & " where order_no = @OrderNo"

        params(0) = DbProvider.CreateParameter
        With params(0)
            .ParameterName = "OrderNo"
            .DbType = DbType.String
            .Value = If(orderNumber, String.Empty)
            .Direction = ParameterDirection.Input
        End With

        Dim dsData As DataSet = GetData(strSql, params)

        Return dsData.Tables.Item(0).Rows.Count > 0

    End Function


    ''' <summary>
    ''' Reads one header row joined to its optional fax and project rows and maps it with BuildDTO.
    ''' Returns Nothing when no header matches, and uses only the first row if more than one comes
    ''' back.
    ''' </summary>
    Public Overloads Function ReadOrderHeader(ByRef poNumber As String, Optional ByRef bLock As Boolean = False) As POOrderDTO Implements IPOOrderDAO.ReadOrderHeader
        Dim poOrderDTO As POOrderDTO = Nothing
        Dim params(0) As IDataParameter
        Dim sSelect As String
        Dim sFrom As String

        params(0) = DbProvider.CreateParameter

        sSelect = "T1.*"

        sFrom = FullTableName("poheadm") & " T1 "
        ' With bLock set, the ROWLOCK and HOLDLOCK table hints keep a row lock on the header until
        ' the enclosing transaction ends.
        If bLock Then sFrom += " with (ROWLOCK, HOLDLOCK) "


        With params(0)
            .ParameterName = "OrderNo"
            ' The order number is sent as a fixed-length string here, whereas the other order_no
            ' lookups in this class use plain String.
            .DbType = DbType.StringFixedLength
            .Value = poNumber
            .Direction = ParameterDirection.Input
        End With
        Dim data As DataSet
        Dim bQtyLastUpliftedExists As Boolean = True


        'Include Header Extra
        sSelect = sSelect & ", T2.fax"
        ' Left outer joins keep the header even when no fax or project row exists. The missing
        ' columns then come back as NULL, which BuildDTO turns into empty strings.
        sFrom = sFrom & " left outer join " & FullTableName("poheadx1m") & " T2 on T1.order_no =T2.order_no"

        'Project Code
        If SageConfig.GetBool("PR_INSTAL") Then
            sSelect = sSelect & ", T3.project_code"
            sFrom = sFrom & " left outer join " & FullTableName("pohdpjm") & " T3 on T1.order_no = T3.order_no"
        End If


        Try
            data = GetData("select " & sSelect & " from " & sFrom & " where T1.order_no = @OrderNo", params)
        Catch ex As Exception
            Throw
        End Try


        If data.Tables(0).Rows.Count = 0 Then
            Return Nothing
        Else
            poOrderDTO = BuildDTO(data.Tables(0).Rows(0))
            Return poOrderDTO
        End If
    End Function

    ''' <summary>
    ''' Maps a header row to a DTO, trimming trailing spaces from text columns and turning NULL
    ''' dates into 1 January 1900. Fax and ProjectCode are set only when their columns are in the
    ''' row, so rows from queries without those joins leave them unset.
    ''' </summary>
    Private Function BuildDTO(ByVal row As DataRow) As POOrderDTO
        Dim result As New POOrderDTO

        With result
            .SuppliersName = row("address1").ToString.TrimEnd()
            .Address1 = row("address2").ToString.TrimEnd()
            .Address2 = row("address3").ToString.TrimEnd()
            .Address3 = row("address4").ToString.TrimEnd()
            .Address4 = row("address5").ToString.TrimEnd()
            .alpha = row("alpha").ToString.TrimEnd()
            .AmendReqNo = row("amend_req_no").ToString.TrimEnd()
            .BuyerID = row("buyer_id").ToString.TrimEnd()
            .CommittedFlag = row("committed_flag").ToString.TrimEnd
            .CommittedYear = row("committed_year").ToString.TrimEnd
            .PLCurrency = row("Currency").ToString.TrimEnd
            If Convert.IsDBNull(row("date_completed")) Then
                .DateCompleted = New DateTime(1900, 1, 1)
            Else
                ' The default date is assigned first and errors are ignored for the next
                ' assignment. A value that cannot be converted therefore leaves 1 January 1900 in
                ' place instead of failing the whole read.
                .DateCompleted = New DateTime(1900, 1, 1)
                On Error Resume Next
                .DateCompleted = row("date_completed")
                On Error GoTo 0
            End If
            If Convert.IsDBNull(row("date_entered")) Then
                .OrderDate = New DateTime(1900, 1, 1)
            Else
                .OrderDate = row("date_entered")
            End If
            If Convert.IsDBNull(row("date_required")) Then
                .RequiredDate = New DateTime(1900, 1, 1)
            Else
                .RequiredDate = row("date_required")
            End If
            .DeliveryAddress1 = row("delivery_address1").ToString.TrimEnd()
            .DeliveryAddress2 = row("delivery_address2").ToString.TrimEnd()
            .DeliveryAddress3 = row("delivery_address3").ToString.TrimEnd()
            .DeliveryAddress4 = row("delivery_address4").ToString.TrimEnd()
            .DeliveryAddress5 = row("delivery_address5").ToString.TrimEnd()
            .DeliveryAddress6 = row("delivery_address6").ToString.TrimEnd()
            .DiscountCategory = row("discount_category").ToString.TrimEnd()
            ' Both rate properties come from the single exchange_rate column, which Save fills
            ' from ContractRate or 0.
            .ContractRate = row("exchange_rate")
            .ExchangeRate = row("exchange_rate")
            .FirmPlanned = row("firm_planned").ToString.TrimEnd()
            .HoldIndicator = row("hold_indicator").ToString.TrimEnd()
            .Memo1 = row("memo1").ToString.TrimEnd()
            .Memo2 = row("memo2").ToString.TrimEnd()
            .MRPIncluded = row("mrp_included").ToString.TrimEnd()
            .NLCompany = row("nl_company").ToString.TrimEnd()
            .OrderNumber = row("order_no").ToString.TrimEnd()
            .OriginalPaperReqNo = row("orig_paper_req_no").ToString.TrimEnd()
            .OriginalReqId = row("orig_req_id").ToString.TrimEnd()
            .OriginalReqNo = row("orig_req_no").ToString.TrimEnd()
            .PLCompany = row("pl_company").ToString.TrimEnd()
            .PriceList = row("price_list").ToString.TrimEnd()
            .Status = row("Status").ToString.TrimEnd()
            .Supplier = row("supplier").ToString.TrimEnd()
            .Reference = row("supplier_ref").ToString.TrimEnd()
            .Analysis1 = row("tran_code1").ToString.TrimEnd()
            .Analysis2 = row("tran_code2").ToString.TrimEnd()
            .Analysis3 = row("tran_code3").ToString.TrimEnd
            .VATType = row("vat_type").ToString.TrimEnd

            'Pickup The Extra Field
            If row.Table.Columns.Contains("fax") Then
                If Convert.IsDBNull(row("fax")) = False Then
                    .Fax = row("fax").ToString.TrimEnd()
                Else
                    .Fax = String.Empty
                End If
            End If


            'Project Code
            If row.Table.Columns.Contains("project_code") Then
                ' Even when the column is present, ProjectCode is filled only if PR_INSTAL is on
                ' when the row is read.
                If SageConfig.GetBool("PR_INSTAL") = True Then
                    If Convert.IsDBNull(row("project_code")) = False Then
                        .ProjectCode = row("project_code").ToString.TrimEnd()
                    Else
                        .ProjectCode = String.Empty
                    End If
                End If

            End If

        End With

        Return result
    End Function

    ''' <summary>
    ''' Reads the header, locked if requested, then asks PODetailDAO to load the requested lines
    ''' into it. With no lines array, only the header is returned; a missing order returns Nothing
    ''' without calling the detail DAO.
    ''' </summary>
    Public Function GetOrder(ByRef sPONumber As String, Optional ByVal lines() As Integer = Nothing, Optional ByRef bLockHeader As Boolean = False, Optional ByRef bLockDetails As Boolean = False) As POOrderDTO Implements IPOOrderDAO.GetOrder
        Dim poOrderDTO As POOrderDTO

        poOrderDTO = ReadOrderHeader(sPONumber, bLockHeader)
        If poOrderDTO Is Nothing Then
            Return poOrderDTO
        End If

        If Not lines Is Nothing Then
            PODetailDAO.GetOrderLines(poOrderDTO, lines, bLockDetails)
        End If

        Return poOrderDTO

    End Function

    ''' <summary>
    ''' Runs the open-order query from the query builder and lets POOrderResultSetExtractor group
    ''' its rows into headers with their lines. The configured version number is passed on for
    ''' mapping the detail rows.
    ''' </summary>
    Public Function GetOpenOrdersAndDetails(ByVal limitToSupplier As String, ByVal lineTypes() As String) As List(Of POOrderDTO) Implements IPOOrderDAO.GetOpenOrdersAndDetails
        Dim queryBuilder As POOpenOrderQueryBuilder = CreateQueryBuilder(limitToSupplier, lineTypes)

        Return AdoTemplate.QueryWithResultSetExtractor(Of List(Of POOrderDTO))(CommandType.Text, queryBuilder.BuildQuery, New POOrderResultSetExtractor(Me.SageConfig.Sage500Version))

    End Function

    ''' <summary>
    ''' Lists the numbers of orders whose status is not D and whose supplier exists in plsuppm,
    ''' sorted by order number. Each DTO carries only OrderNumber, and an empty result gives an
    ''' empty list.
    ''' </summary>
    Public Function GetOrderForDownload() As List(Of POOrderDTO) Implements IPOOrderDAO.GetOrderForDownload

        Dim poOrderList As List(Of POOrderDTO)
        Dim strSql As String
        Dim dsData As DataSet

        Try
            poOrderList = New List(Of POOrderDTO)

            strSql = "select a.order_no from " & FullTableName("poheadm") & " a, " & FullTableName("plsuppm") & " b" & _
                    " where a.supplier = b.supplier" & _
                    " and a.status <> 'D'" & _
                    " order by order_no "


            dsData = MyBase.GetData(strSql)

            If dsData.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In dsData.Tables(0).Rows
                    Dim poOrderDTO As POOrderDTO
                    poOrderDTO = BuildDTOForDownloadPO(row)
                    poOrderList.Add(poOrderDTO)
                Next
            End If
            Return poOrderList

        Catch ex As System.Exception
            Throw

        End Try

    End Function


    ''' <summary>
    ''' Makes the same selection as GetOrderForDownload, narrowed to one supplier. Trailing spaces
    ''' are trimmed from supplier before matching, so supplier must not be Nothing.
    ''' </summary>
    Public Function GetOrderForBrowse(ByVal supplier As String, ByVal lineTypes() As String) As List(Of POOrderBrowseDTO) Implements IPOOrderDAO.GetOrderForBrowse

        Dim poOrderList As List(Of POOrderBrowseDTO)
        Dim strSql As String
        Dim dsData As DataSet
        Dim params(0) As IDataParameter

        Try
            poOrderList = New List(Of POOrderBrowseDTO)

            strSql = "select a.order_no from " & FullTableName("poheadm") & " a, " & FullTableName("plsuppm") & " b" & _
                    " where a.supplier = b.supplier" & _
                    " and a.status <> 'D'" & _
                    " and a.supplier = @Supplier" & _
                    " order by order_no "

            params(0) = DbProvider.CreateParameter
            With params(0)
                .ParameterName = "Supplier"
                .DbType = DbType.String
                .Value = supplier.TrimEnd
                .Direction = ParameterDirection.Input
            End With

            dsData = MyBase.GetData(strSql, params)

            If dsData.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In dsData.Tables(0).Rows
                    Dim poOrderDTO As POOrderBrowseDTO
                    poOrderDTO = BuildDTOForBrowsePO(row)
                    poOrderList.Add(poOrderDTO)
                Next
            End If

            Return poOrderList

        Catch ex As System.Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Sets only PONumber; TrimEnd is resolved at run time on the column value.
    ''' </summary>
    Private Function BuildDTOForBrowsePO(ByVal row As DataRow) As POOrderBrowseDTO
        Dim result As New POOrderBrowseDTO

        Try
            With result
                .PONumber = row("order_no").TrimEnd
            End With

            Return result
        Catch ex As System.Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Sets only OrderNumber; TrimEnd is resolved at run time on the column value.
    ''' </summary>
    Private Function BuildDTOForDownloadPO(ByVal row As DataRow) As POOrderDTO
        Dim result As New POOrderDTO

        Try
            With result
                .OrderNumber = row("order_no").TrimEnd
            End With

            Return result
        Catch ex As System.Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Creates a plain header query builder through the base class factory.
    ''' </summary>
    Protected Function CreateQueryBuilder() As POOrderQueryBuilder
        Return MyBase.CreateQueryBuilder(Of POOrderQueryBuilder)()
    End Function

    ''' <summary>
    ''' Creates the open-order builder through the base factory and sets the supplier filter and
    ''' line types on it. It then returns the builder as POOpenOrderQueryBuilder; the cast holds
    ''' because the object was created as that type.
    ''' </summary>
    Protected Function CreateQueryBuilder(ByVal limitToSupplier As String, ByVal lineTypes() As String) As POOpenOrderQueryBuilder
        Dim builder As POOrderQueryBuilder = MyBase.CreateQueryBuilder(Of POOpenOrderQueryBuilder)()
        builder.LimitToSupplier = limitToSupplier
        builder.LineTypes = lineTypes

        Return DirectCast(builder, POOpenOrderQueryBuilder)
    End Function

    ''' <summary>
    ''' Inserts the project link row for the order, with order_no limited to 10 characters and
    ''' project_code to 20, matching the header's order_no length.
    ''' </summary>
    Private Sub InsertRowPOHDPJD(ByRef poOrderDTO As POOrderDTO)
        Dim strSql As String
        Dim bldr As Spring.Data.Common.IDbParametersBuilder

        strSql = "insert into " & FullTableName("pohdpjm") & _
                " (order_no, project_code) " & _
                " VALUES (@order_no, @project_code) "

        ' Create the parameters
        bldr = Me.CreateDbParametersBuilder()
        bldr.Create().Name("order_no").Type(DbType.String).Size(10).Value(poOrderDTO.OrderNumber)
        bldr.Create().Name("project_code").Type(DbType.String).Size(20).Value(poOrderDTO.ProjectCode)

        AdoTemplate.ExecuteScalar(CommandType.Text, strSql, bldr.GetParameters)

    End Sub

    ''' <summary>
    ''' Inserts the fax row for the order into poheadx1m, using string parameters with no length
    ''' set.
    ''' </summary>
    Private Sub InsertRowX1D(ByRef poOrderDTO As POOrderDTO)
        Dim strSql As String
        Dim bldr As Spring.Data.Common.IDbParametersBuilder

        strSql = "INSERT INTO " & FullTableName("poheadx1m") & _
                " ( fax,order_no)"

        ' Create the parameters
        bldr = Me.CreateDbParametersBuilder()
        bldr.Create().Name("fax").Type(DbType.String).Value(poOrderDTO.Fax)
        bldr.Create().Name("order_no").Type(DbType.String).Value(poOrderDTO.OrderNumber)


        AdoTemplate.ExecuteScalar(CommandType.Text, strSql & " VALUES (@fax,@order_no)", bldr.GetParameters)

    End Sub


End Class
