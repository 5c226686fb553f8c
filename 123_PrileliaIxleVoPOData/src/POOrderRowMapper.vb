' Turns one row of a purchase order query into a POOrderDTO, with Spring.Data calling MapRow once
' per row. MapRow reads each column by name through a NullMappingDataReader view of the same
' reader, so the caller must supply that reader type. Most columns are read unconditionally. The
' two optional ones are first checked with HasColumn, so one mapper serves queries that do or
' don't select them.
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders
Imports Spring.Data.Generic

Public Class POOrderRowMapper
    Implements IRowMapper(Of POOrderDTO)


    Public Function MapRow(reader As IDataReader, rowNum As Integer) As POOrderDTO Implements IRowMapper(Of POOrderDTO).MapRow
        Dim retval As POOrderDTO = New POOrderDTO
        ' DirectCast throws InvalidCastException when the reader isn't a NullMappingDataReader, so
        ' this mapper only works with readers of that kind.
        Dim dataReader As API.Framework.Data.NullMappingDataReader = DirectCast(reader, API.Framework.Data.NullMappingDataReader)
        With retval
            ' Each supplier field takes the next-numbered address column: address1 fills
            ' SuppliersName, address2 fills Address1, and so on through address5 into Address4.
            .SuppliersName = dataReader.GetString("address1")
            .Address1 = dataReader.GetString("address2")
            .Address2 = dataReader.GetString("address3")
            .Address3 = dataReader.GetString("address4")
            .Address4 = dataReader.GetString("address5")
            .alpha = dataReader.GetString("alpha")
            .AmendReqNo = dataReader.GetString("amend_req_no")
            .BuyerID = dataReader.GetString("buyer_id")
            .CommittedFlag = dataReader.GetString("committed_flag")
            .CommittedYear = dataReader.GetString("committed_year")
            .PLCurrency = dataReader.GetString("Currency")
            .DateCompleted = dataReader.GetDate("date_completed")
            .RequiredDate = dataReader.GetDate("date_required")
            .OrderDate = dataReader.GetDate("date_entered")
            .DeliveryAddress1 = dataReader.GetString("delivery_address1")
            .DeliveryAddress2 = dataReader.GetString("delivery_address2")
            .DeliveryAddress3 = dataReader.GetString("delivery_address3")
            .DeliveryAddress4 = dataReader.GetString("delivery_address4")
            .DeliveryAddress5 = dataReader.GetString("delivery_address5")
            .DeliveryAddress6 = dataReader.GetString("delivery_address6")
            .DiscountCategory = dataReader.GetString("discount_category")
            ' ContractRate and ExchangeRate both read exchange_rate, so the two start out equal.
            .ContractRate = dataReader.GetDouble("exchange_rate")
            .ExchangeRate = dataReader.GetDouble("exchange_rate")
            .FirmPlanned = dataReader.GetString("firm_planned")
            .HoldIndicator = dataReader.GetString("hold_indicator")
            .Memo1 = dataReader.GetString("memo1")
            .Memo2 = dataReader.GetString("memo2")
            .MRPIncluded = dataReader.GetString("mrp_included")
            .NLCompany = dataReader.GetString("nl_company")
            .OrderNumber = dataReader.GetString("order_no")
            .OriginalPaperReqNo = dataReader.GetString("orig_paper_req_no")
            .OriginalReqId = dataReader.GetString("orig_req_id")
            .OriginalReqNo = dataReader.GetString("orig_req_no")
            .PLCompany = dataReader.GetString("pl_company")
            .PriceList = dataReader.GetString("price_list")
            .Status = dataReader.GetString("Status")
            .Supplier = dataReader.GetString("supplier")
            .Reference = dataReader.GetString("supplier_ref")
            .Analysis1 = dataReader.GetString("tran_code1")
            .Analysis2 = dataReader.GetString("tran_code2")
            .Analysis3 = dataReader.GetString("tran_code3")
            .VATType = dataReader.GetString("vat_type")

            ' When fax or project_code is absent from the result set, the property keeps its
            ' POOrderDTO default and no lookup of the missing column is attempted.
            If HasColumn(reader, "fax") Then .Fax = dataReader.GetString("fax")
            If HasColumn(reader, "project_code") Then .ProjectCode = dataReader.GetString("project_code")
        End With
        Return retval
    End Function

    ''' <summary>
    ''' Scans field names with an ordinal, case-insensitive match, so "FAX" matches "fax". It
    ''' returns False when the record has no fields, and each call costs one pass over the fields.
    ''' </summary>
    Private Shared Function HasColumn(record As IDataRecord, columnName As String) As Boolean
        For i As Integer = 0 To record.FieldCount - 1
            If String.Equals(record.GetName(i), columnName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function


End Class
