' Reads and writes price lists in one of two tables chosen by Mode: PurchaseOnPrice uses polistm
' and any other mode uses oplistm. A list is stored as one header row with an empty product_code
' plus detail rows keyed by product code and sequence number. Saving builds a parameter set with
' defaults, derives an INSERT from the parameter names, fills the values from the DTOs and runs it
' once per row. Reading splits rows into header or detail by whether product_code is blank. Mode
' is shared state read by TableName and the parameter setters, so set it before saving, deleting
' or checking existence; both GetData overloads set it themselves.
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Spring.Data.Common
Imports System.Text
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

Public Class PriceListDAO

    Inherits SageBaseDAO

    Implements IPriceListDAO

    Private _STUnitDAO As ISTUnitDAO

    ''' <summary>
    ''' Header parameter set, rebuilt by Save and filled by SetItemParameter just before the header
    ''' insert runs.
    ''' </summary>
    Private _headerParams As IDbParameters

    ''' <summary>
    ''' Detail parameter set, shared by every InternalSaveDetail call in one save and refilled for
    ''' each row, so it must be built before any detail is saved.
    ''' </summary>
    Private _detailParams As IDbParameters

    Private _headerInsertSql As String

    ''' <summary>
    ''' INSERT text derived from _detailParams; it must be rebuilt together with them so that its
    ''' columns match the parameters.
    ''' </summary>
    Private _detailInsertSQL As String

    Public Property STUnitDAO As ISTUnitDAO
        Get
            Return _STUnitDAO
        End Get
        Set(value As ISTUnitDAO)
            _STUnitDAO = value
        End Set
    End Property

    Public Sub New()

        MyBase.New(SageModules.EnterpriseFinance)

    End Sub

    Private _Mode As EnumPriceListMode
    ''' <summary>
    ''' Decides the table through TableName and where customer_code comes from when saving, so every
    ''' save, delete and existence check depends on its current value.
    ''' </summary>
    Public Property Mode As EnumPriceListMode Implements IPriceListDAO.Mode
        Get
            Return _Mode
        End Get
        Set(value As EnumPriceListMode)
            _Mode = value
        End Set
    End Property

    Private _SupplierforBrowse As String
    Public Property SupplierForBrowse As String Implements IPriceListDAO.SupplierForBrowse
        Get
            Return _SupplierforBrowse
        End Get
        Set(value As String)
            _SupplierforBrowse = value
        End Set
    End Property

    ''' <summary>
    ''' Saves a single detail row without renumbering it, rebuilding the detail parameters and SQL
    ''' first because InternalSaveDetail depends on both.
    ''' </summary>
    Public Sub SaveDetail(ByVal priceList As PriceListBaseDTO, ByVal priceListDetail As PriceListDetailDTO) Implements IPriceListDAO.SaveDetail

        _detailParams = CreateDetailParamerters()
        _detailInsertSQL = BuildInsertSQL(_detailParams)

        InternalSaveDetail(priceListDetail, priceList)

    End Sub

    ''' <summary>
    ''' Saves every child of the list sorted by product code, numbering repeats of the same product
    ''' and splitting a dated first row in two. Children must really be a List(Of TDetail), or the
    ''' CType throws.
    ''' </summary>
    Public Sub SaveDetails(Of TDetail As PriceListDetailDTO)(priceList As PriceListBaseDTO) Implements IPriceListDAO.SaveDetails

        Dim sequence As Integer = 0
        ' Starts empty, so if the first sorted detail has an empty product code it counts as a
        ' repeat and gets sequence "01".
        Dim previousProduct As String = ""

        _detailParams = CreateDetailParamerters()
        _detailInsertSQL = BuildInsertSQL(_detailParams)

        For Each detail As TDetail In CType(priceList.Children, List(Of TDetail)).OrderBy(Function(x) x.ProductServiceCode).ToList

            ' Example: for product codes A, A, B the first A keeps sequence 0 and its own
            ' SequenceNumber, the second A becomes "01", and B resets to 0.
            If detail.ProductServiceCode = previousProduct Then

                sequence = sequence + 1
                detail.SequenceNumber = sequence.ToString("00")

            Else

                ' The first row of a product keeps whatever SequenceNumber it already had; only
                ' the dated second insert below overwrites it with "00".
                sequence = 0

            End If

            ' Only the first row of each product is split, and only when both dates are present;
            ' later rows and undated rows are inserted once as they are.
            If sequence = 0 AndAlso detail.StartDate IsNot Nothing AndAlso detail.EndDate IsNot Nothing Then

                'store start and end date and remove that from the record
                Dim tempDate As Date = detail.StartDate.Value
                Dim tempEndDate As Date = detail.EndDate.Value
                detail.StartDate = Nothing
                detail.EndDate = Nothing

                'First record with no start date or end date
                InternalSaveDetail(detail, priceList)

                'Then Record will start and end date
                detail.StartDate = tempDate
                detail.EndDate = tempEndDate
                detail.SequenceNumber = sequence.ToString("00")
                ' The second insert carries the restored dates with sequence "00", while the
                ' undated insert above used the row's earlier SequenceNumber.
                InternalSaveDetail(detail, priceList)

                tempDate = Nothing
                tempEndDate = Nothing

            Else

                InternalSaveDetail(detail, priceList)

            End If

            ' Comparison is against the previous row in sorted order, so equal codes are always
            ' adjacent and the counter works.
            previousProduct = detail.ProductServiceCode

        Next

    End Sub

    ''' <summary>
    ''' Inserts the header row, then all details. The header INSERT is built from the header
    ''' parameters, so it has no price or new_price columns and keeps empty defaults for
    ''' product_code and sequence_number.
    ''' </summary>
    Public Sub Save(Of TDetail As PriceListDetailDTO)(ByVal priceList As PriceListBaseDTO) Implements IPriceListDAO.Save

        _headerParams = CreateHeaderParameters()
        _detailParams = CreateDetailParamerters()
        _headerInsertSql = BuildInsertSQL(_headerParams)
        SetItemParameter(priceList)
        ' ExecuteScalar is used only to run the insert; its result is discarded.
        AdoTemplate.ExecuteScalar(CommandType.Text, _headerInsertSql, _headerParams)

        SaveDetails(Of TDetail)(priceList)

    End Sub

    Private Sub InternalSaveDetail(detailDto As PriceListDetailDTO, ByVal pricelist As PriceListBaseDTO)

        ' Rows whose IsSavable is False are silently skipped, so they get no insert even though
        ' SaveDetails may already have given them a sequence number.
        If detailDto.IsSavable Then

            SetDetailParameter(detailDto, pricelist)
            AdoTemplate.ExecuteScalar(CommandType.Text, _detailInsertSQL, _detailParams)

        End If

    End Sub

    ''' <summary>
    ''' Fills a detail from a row whose columns are named like the insert parameters, with the "@"
    ''' prefix, unlike PopulateDetailData, which reads plain column names.
    ''' </summary>
    Protected Function BuildDetailDTO(financialTransItem As IFinancialTransItem, row As System.Data.DataRow, idx As Integer) As Finance.Types.Financial.IFinancialTransDetail

        Dim priceListDetail As PriceListDetailDTO = financialTransItem.CreateDetail

        With priceListDetail

            .NewPrice = row("@new_price")
            .Price = row("@price")
            .EndDate = row("@price_end_date")
            .StartDate = row("@price_start_date")
            .ProductServiceCode = row("@product_code")
            .SequenceNumber = row("@sequence_number").ToString.TrimEnd()
            .Unit = row("@unit_code").ToString.TrimEnd()
            .UnitCodeGroup = row("@unit_code_group").ToString.TrimEnd()
            ' CDbl on the trimmed text throws if the column is empty or not numeric.
            .UnitQtyPerPrice = CDbl(row("@unit_qty_per_price").ToString.TrimEnd())
            ' Only the exact text "Y" after trimming means VAT inclusive; any other value,
            ' including lowercase "y", gives False.
            .VAT = (row("@vat_inclusive_flag").ToString.TrimEnd() = "Y") ' y or n

        End With

        Return priceListDetail

    End Function


    Protected Function CreateHeaderParameters() As IDbParameters

        ' Header rows use only the common columns, so they have no price or new_price parameter.
        Return CreateBuilderWithDefaultValue.GetParameters

    End Function

    ''' <summary>
    ''' Detail parameters are the common set plus the two price columns, so detail INSERTs have two
    ''' more columns than header INSERTs.
    ''' </summary>
    Protected Function CreateDetailParamerters() As IDbParameters

        Dim paramBuilder As IDbParametersBuilder = CreateBuilderWithDefaultValue()

        With paramBuilder

            .Create.Name("price").Type(DbType.Decimal)
            .Create.Name("new_price").Type(DbType.Decimal)

        End With

        Return paramBuilder.GetParameters

    End Function

    ''' <summary>
    ''' Creates the columns that header and detail rows share, with defaults that hold for any field
    ''' the setters leave untouched, for example the empty product_code that marks a header row.
    ''' customer_code gets no default value here.
    ''' </summary>
    Protected Function CreateBuilderWithDefaultValue() As IDbParametersBuilder

        Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
        paramBuilder.GetParameters()

        With paramBuilder

            .Create.Name("price_list").Type(DbType.String).Size(3).Value("")
            .Create.Name("product_code").Type(DbType.String).Size(20).Value("")
            .Create.Name("sequence_number").Type(DbType.String).Size(2).Value("")
            .Create.Name("unit_code").Type(DbType.String).Size(6).Value("")
            .Create.Name("unit_code_group").Type(DbType.String).Size(1).Value("")
            .Create.Name("currency_code").Type(DbType.String).Size(3).Value("")
            .Create.Name("description").Type(DbType.String).Size(20).Value("")
            .Create.Name("customer_code").Type(DbType.String).Size(8)
            .Create.Name("unit_qty_per_price").Type(DbType.Decimal).Value(0)
            .Create.Name("price_start_date").Type(DbType.Date).Value(System.Data.SqlTypes.SqlDateTime.Null)
            .Create.Name("price_end_date").Type(DbType.Date).Value(System.Data.SqlTypes.SqlDateTime.Null)
            .Create.Name("vat_inclusive_flag").Type(DbType.String).Size(1).Value("")

        End With

        Return paramBuilder

    End Function

    Private Function BuildInsertSQL(ByVal dbParamters As Spring.Data.Common.IDbParameters) As String

        ' Order of the names follows the parameter collection, so columns and values stay paired.
        Dim paramList As List(Of String) = GetParameterList(dbParamters)

        Dim insertSQL As String = "INSERT INTO {0} ({1} ) VALUES ({2} )"

        ' Example: parameters price_list and product_code in PurchaseOnPrice mode give "INSERT
        ' INTO <polistm full name> (price_list,product_code ) VALUES (@price_list,@product_code
        ' )".
        Return String.Format(insertSQL, TableName, String.Join(",", paramList), String.Join(",", paramList.Select(Function(x) "@" + x)))

    End Function

    Private Function GetParameterList(ByVal dbParameters As Spring.Data.Common.IDbParameters) As List(Of String)

        Dim paramList As New List(Of String)

        For Each param As IDbDataParameter In dbParameters.DataParameterCollection

            ' Strips "@" so the names can serve as column names whether or not the builder stored
            ' them with the prefix.
            paramList.Add(param.ParameterName.Replace("@", ""))

        Next

        Return paramList

    End Function

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, for example
    ''' O'Neil becomes O''Neil. Nothing is returned unchanged.
    ''' </summary>
    Private Shared Function EscapeSqlLiteral(ByVal value As String) As String

        If value Is Nothing Then
            Return Nothing
        End If

        Return value.Replace("'", "''")

    End Function

    ''' <summary>
    ''' Fills only the header fields; product_code, sequence_number, prices and dates keep the
    ''' defaults from CreateBuilderWithDefaultValue.
    ''' </summary>
    Protected Sub SetItemParameter(ByVal priceList As PriceListBaseDTO)

        With priceList

            _headerParams("@price_list").Value = .PriceList.GetValueOrDefault
            _headerParams("@currency_code").Value = .CurrencyCode.GetValueOrDefault("")
            _headerParams("@Description").Value = .PriceListDescription.GetValueOrDefault
            ' A header carries the account only for purchase lists; for other modes customer_code
            ' is stored as an empty string.
            _headerParams("@customer_code").Value = IIf(Mode = EnumPriceListMode.PurchaseOnPrice, .Account, "")

        End With

    End Sub

    Protected Sub SetDetailParameter(ByVal priceListDetail As PriceListDetailDTO, ByVal parent As PriceListBaseDTO)

        With priceListDetail

            _detailParams("@price_list").Value = parent.PriceList
            _detailParams("@product_code").Value = .ProductServiceCode.GetValueOrDefault
            _detailParams("@sequence_number").Value = .SequenceNumber.GetValueOrDefault
            ' Purchase lists take the customer code from the parent header, other modes from the
            ' detail itself; a blank or whitespace account is stored as an empty string.
            _detailParams("@Customer_code").Value = If(Mode = EnumPriceListMode.PurchaseOnPrice, If(String.IsNullOrWhiteSpace(parent.Account), "", parent.Account), If(String.IsNullOrWhiteSpace(priceListDetail.Account), "", priceListDetail.Account))
            _detailParams("@new_price").Value = .NewPrice.GetValueOrDefault
            _detailParams("@price").Value = .Price.GetValueOrDefault
            ' A missing date is sent as SqlDateTime.Null, matching the default given when the
            ' parameter was created.
            _detailParams("@price_end_date").Value = IIf(.EndDate.HasValue, .EndDate, SqlTypes.SqlDateTime.Null)
            _detailParams("@price_start_date").Value = IIf(.StartDate.HasValue, .StartDate, SqlTypes.SqlDateTime.Null)
            _detailParams("@unit_code").Value = .Unit.GetValueOrDefault()
            _detailParams("@unit_code_group").Value = .UnitCodeGroup.GetValueOrDefault
            _detailParams("@unit_qty_per_price").Value = .UnitQtyPerPrice.GetValueOrDefault
            ' Writes "Y" only when VAT is True, and "N" both for False and for no value.
            _detailParams("@vat_inclusive_flag").Value = If(.VAT.GetValueOrDefault AndAlso .VAT.GetValueOrDefault = True, "Y", "N")

        End With

    End Sub

    Protected ReadOnly Property TableName As String
        Get
            ' Both table names go through FullTableName, so every query here reads or writes the
            ' qualified name.
            Return IIf(Mode = EnumPriceListMode.PurchaseOnPrice, FullTableName("polistm"), FullTableName("oplistm"))
        End Get
    End Property

    ''' <summary>
    ''' Lists header rows only, selected by an empty product_code, in the current Mode's table.
    ''' Returns Nothing rather than an empty list when no header exists, so callers must check for
    ''' it.
    ''' </summary>
    Public Function GetDataForBrowse() As IList(Of PriceListBrowseDTO) Implements IPriceListDAO.GetDataForBrowse

        Dim selectSQL As New System.Text.StringBuilder

        ' Read uncommitted lets the browse see rows that other transactions have not yet
        ' committed.
        selectSQL.Append("set transaction isolation level read uncommitted;")
        selectSQL.Append("select customer_code, price_list, description, currency_code from " + TableName + " Where product_code='' ")

        Dim dataList As DataSet = MyBase.GetData(selectSQL.ToString)
        Dim priceList As New List(Of PriceListBrowseDTO)
        If dataList.Tables(0).Rows.Count > 0 Then

            For Each row As DataRow In dataList.Tables(0).Rows

                Dim plist As New PriceListBrowseDTO
                plist.Code = row("price_list").ToString.TrimEnd
                plist.Description = row("description").ToString.TrimEnd
                plist.CurrencyCode = row("currency_code").ToString.TrimEnd
                plist.Account = row("customer_code").ToString.TrimEnd

                priceList.Add(plist)

            Next

            Return priceList

        End If

        Return Nothing
    End Function


    Public Function GetData(ByVal priceList As String) As PriceListSOPDTO Implements IPriceListDAO.GetData

        ' Sets the shared Mode as a side effect, so later saves and deletes on this instance
        ' target oplistm until Mode changes.
        Mode = EnumPriceListMode.SafeOnPrice

        Dim selectSQL As New System.Text.StringBuilder

        selectSQL.Append("set transaction isolation level read uncommitted;")
        ' The left join keeps detail rows that have no stock record; their stockDescription comes
        ' back null and PopulateDetailData turns it into "Not Found". The price list value is
        ' embedded as a literal after quote doubling.
        selectSQL.Append(String.Format("select p.*, c.name as customerName, s.description as stockDescription from {0} p left join (select distinct product, description from {1}) as s on s.product=p.product_code left join {2} c on c.customer=p.customer_code where p.price_list = '", TableName, FullTableName("stockm"), FullTableName("slcustm")) + EscapeSqlLiteral(priceList) + "'")

        Dim dataList As DataSet = MyBase.GetData(selectSQL.ToString)

        Dim result As New PriceListSOPDTO

        If dataList.Tables(0).Rows.Count > 0 Then

            For Each row As DataRow In dataList.Tables(0).Rows

                With result

                    ' A blank product_code marks the header; if several such rows exist, the last
                    ' one read fills the header fields.
                    If String.IsNullOrWhiteSpace(row("product_code").ToString) Then

                        .PriceList = row("price_list").ToString.TrimEnd
                        .CurrencyCode = row("currency_code").ToString.TrimEnd
                        .PriceListDescription = row("Description").ToString.TrimEnd

                        ' The rowstamp column is read only when the configured version is 6 or
                        ' above.
                        If SageConfig.Sage500Version >= 6 Then
                            .RowStamp = CType(row("rowstamp"), Byte())
                        End If

                    Else

                        With .PriceListDetailList

                            Dim detail As PriceListSOPDetailDTO = PopulateDetailData(Of PriceListSOPDetailDTO)(row)
                            ' SOP details keep their own customer code, which SetDetailParameter
                            ' writes back when Mode is not PurchaseOnPrice.
                            detail.Account = row("customer_code").ToString.TrimEnd
                            .Add(detail)

                        End With

                    End If

                End With

            Next

        End If

        ' With no matching rows this is an empty DTO, not Nothing, unlike GetDataForBrowse.
        Return result

    End Function

    Public Function GetData(ByVal supplier As String, ByVal priceList As String) As Finance.Types.PriceList.PriceListPOPDTO Implements IPriceListDAO.GetData

        ' Switches the shared Mode so that TableName and later saves use polistm.
        Mode = EnumPriceListMode.PurchaseOnPrice

        Dim selectSQL As New System.Text.StringBuilder

        selectSQL.Append("set transaction isolation level read uncommitted;")
        ' Filters on both supplier and price list, so a list stored under another supplier code is
        ' not returned.
        selectSQL.Append(String.Format("select p.*, s.description as stockDescription from {0} p left join (select distinct product, description, price, current_cost from {1}) as s on s.product=p.product_code Where customer_code = '", TableName, FullTableName("stockm")) + EscapeSqlLiteral(supplier) + "' and price_list = '" + EscapeSqlLiteral(priceList) + "'")

        Dim dataList As DataSet = MyBase.GetData(selectSQL.ToString)

        Dim result As New PriceListPOPDTO

        If dataList.Tables(0).Rows.Count > 0 Then

            For Each row As DataRow In dataList.Tables(0).Rows

                With result
                    If String.IsNullOrWhiteSpace(row("product_code").ToString) Then

                        .PriceList = row("price_list").ToString.TrimEnd
                        .CurrencyCode = row("currency_code").ToString.TrimEnd
                        .PriceListDescription = row("Description").ToString.TrimEnd
                        ' Only the purchase header stores the account, which SetItemParameter and
                        ' SetDetailParameter later read for customer_code.
                        .Account = row("customer_code").ToString.TrimEnd

                        If SageConfig.Sage500Version >= 6 Then
                            .RowStamp = CType(row("rowstamp"), Byte())
                        End If

                    Else

                        With .PriceListDetailList

                            Dim detail As PriceListPOPDetailDTO = PopulateDetailData(Of PriceListPOPDetailDTO)(row)
                            .Add((detail))

                        End With

                    End If

                End With

            Next

        End If

        Return result

    End Function

    ''' <summary>
    ''' Builds one detail of type T from a row in the joined query; T needs a parameterless
    ''' constructor so the method can create it.
    ''' </summary>
    Protected Function PopulateDetailData(Of T As {New, PriceListDetailDTO})(ByVal row As DataRow) As T

        Dim result As New T

        With result

            .ProductServiceCode = row("product_code").ToString.TrimEnd
            .Price = row("price")
            .NewPrice = row("new_price")
            .Unit = row("unit_code").ToString.TrimEnd()
            ' A null date in the database leaves the DTO date unset instead of assigning DBNull.
            If Not IsDBNull(row("price_start_date")) Then
                .StartDate = row("price_start_date")
            End If

            If Not IsDBNull(row("price_end_date")) Then
                .EndDate = row("price_end_date")
            End If
            .UnitCodeGroup = row("unit_code_group").ToString.TrimEnd
            .UnitQtyPerPrice = row("unit_qty_per_price")
            ' VAT is True only for the untrimmed text "Y".
            .VAT = CBool(row("vat_inclusive_flag").ToString = "Y")
            .SequenceNumber = row("sequence_number")

            Dim productDescription As String = "Not Found"

            If IsDBNull(row("stockDescription")) = False Then
                productDescription = row("stockDescription").ToString.TrimEnd
            End If

            .ProductDescription = productDescription
            ' StandardPrice and Price both come from the same price column; CDbl throws if that
            ' column is null.
            .StandardPrice = CDbl(row("price"))

        End With

        Return result

    End Function

    ''' <summary>
    ''' Matches any row of the list, header or detail. A supplier filter is added only when supplier
    ''' is non-blank after trimming, and supplier must not be Nothing because TrimEnd is called on
    ''' it.
    ''' </summary>
    Public Function Exists(ByVal priceList As String, Optional ByVal supplier As String = "") As Boolean Implements IPriceListDAO.Exists

        If String.IsNullOrWhiteSpace(priceList) Then
            Return False
        End If

        Dim selectSQL As String = String.Format("select * from {0} where price_list = '{1}' ", TableName, EscapeSqlLiteral(priceList.TrimEnd)) & IIf(supplier.TrimEnd <> "", " and customer_code = '" + EscapeSqlLiteral(supplier.TrimEnd) + "'", "")

        If MyBase.GetData(selectSQL).Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Return True

    End Function

    Public Function Delete(ByVal priceList As String) As Boolean Implements IPriceListDAO.Delete

        Try

            ' Removes the header and every detail of the list in the current table, for all
            ' customer codes.
            Dim sql As String = String.Format("delete {0} where price_list = '{1}'", TableName, EscapeSqlLiteral(priceList.TrimEnd))
            AdoTemplate.ExecuteScalar(CommandType.Text, sql)

            Return True

        Catch ex As Exception

            ' Any exception, including a Nothing priceList failing on TrimEnd, is turned into
            ' False, so callers get no error detail.
            Return False

        End Try

    End Function

    Private Function WhereSQLA() As String

        ' Parameter names here must match those created in CreateBaseParamsA.
        Return " where price_list=@pricelist and customer_code=@customercode"

    End Function

    ''' <summary>
    ''' Parameters for WhereSQLA; sizes match the corresponding columns in
    ''' CreateBuilderWithDefaultValue.
    ''' </summary>
    Private Function CreateBaseParamsA(ByVal pricelist As String, ByVal customercode As String) As IDbParametersBuilder

        Dim baseParamsBuilder As IDbParametersBuilder = CreateDbParametersBuilder()

        With baseParamsBuilder

            .Create.Name("pricelist").Type(DbType.String).Size(3).Value(pricelist)
            .Create.Name("customercode").Type(DbType.String).Size(8).Value(customercode.GetValueOrDefault(""))

        End With

        Return baseParamsBuilder

    End Function

    ''' <summary>
    ''' Adds the product code parameter used only by WhereSQLB.
    ''' </summary>
    Private Function CreateBaseParamsB(ByVal pricelist As String, ByVal customercode As String, ByVal productcode As String) As IDbParametersBuilder

        Dim baseParamsBuilder As IDbParametersBuilder = CreateBaseParamsA(pricelist, customercode)

        With baseParamsBuilder

            .Create.Name("productcode").Type(DbType.String).Size(20).Value(productcode)

        End With

        Return baseParamsBuilder

    End Function

    ''' <summary>
    ''' Deletes only the rows of one list for one customer code, using parameters instead of quoted
    ''' literals.
    ''' </summary>
    Public Function Delete(ByVal priceList As String, ByVal customer As String) As Boolean Implements IPriceListDAO.Delete

        Try
            Dim deleteSQL As String = "delete " + TableName + WhereSQLA()

            Dim baseParams As IDbParametersBuilder = CreateBaseParamsA(priceList, customer)
            AdoTemplate.ExecuteScalar(CommandType.Text, deleteSQL, baseParams.GetParameters)

            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function
    ''' <summary>
    ''' Removes every sequence number of one product for the given list and customer; header rows
    ''' survive unless productCode is empty.
    ''' </summary>
    Public Function Delete(ByVal priceList As String, ByVal customer As String, ByVal productCode As String) As Boolean Implements IPriceListDAO.Delete

        Try
            Dim deleteSQL As String = "delete " + TableName + WhereSQLB()

            Dim baseParams As IDbParametersBuilder = CreateBaseParamsB(priceList, customer, productCode)
            Dim obj = AdoTemplate.ExecuteScalar(CommandType.Text, deleteSQL, baseParams.GetParameters)
            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

    Private Function WhereSQLB() As String

        ' Parameter names here must match those created in CreateBaseParamsB.
        Return " where price_list=@pricelist and customer_code=@customercode and product_code=@productcode"

    End Function

    Public Function DetailExists(ByVal priceList As String, ByVal customer As String, ByVal productCode As String) As Boolean Implements IPriceListDAO.DetailExists

        ' Returns False only when all three inputs are blank; otherwise priceList must not be
        ' Nothing, while a Nothing customer or productCode is treated as an empty string.
        If (String.IsNullOrWhiteSpace(priceList) AndAlso String.IsNullOrWhiteSpace(customer) AndAlso String.IsNullOrWhiteSpace(productCode)) Then
            Return False
        End If

        ' An empty productCode matches the header row, so this can report a header as an existing
        ' detail.
        Dim selectSQL As String = "select * from " + TableName + " where price_list = '" + EscapeSqlLiteral(priceList.TrimEnd) + "' and customer_code = '" + EscapeSqlLiteral(If(customer Is Nothing, "", customer.TrimEnd())) + "' and product_code = '" + EscapeSqlLiteral(If(productCode Is Nothing, "", productCode.TrimEnd())) + "'"
        Dim result As DataSet = MyBase.GetData(selectSQL)

        If result.Tables(0).Rows.Count = 0 Then
            Return False
        End If

        Return True

    End Function


End Class
