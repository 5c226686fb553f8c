Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Spring.Data.Generic

''' <summary>
''' Maps the columns an outstanding customer or supplier item shares with its account: the
''' account's name, address and analysis, the item's type, dates and amounts. The item is aged
''' from its invoice date, or from its due date when useInvoiceDate is False.
''' </summary>
Friend MustInherit Class AgedDebtorsAccountInvoiceMapper(Of T As {New, BaseCreditorsDebtorsDTO})
  Implements IRowMapper(Of T)

  Private ReadOnly _useInvoiceDate As Boolean

  Protected Sub New(useInvoiceDate As Boolean)
    _useInvoiceDate = useInvoiceDate
  End Sub

  Public Overridable Function MapRow(reader As IDataReader, rowNum As Integer) As T Implements IRowMapper(Of T).MapRow
    Dim row = CType(reader, NullMappingDataReader)
    Dim result As New T
    With result
      .Name = row.GetString("name")
      .AlphaCode = row.GetString("alpha")
      .AddressLine1 = row.GetString("address1")
      .AddressLine2 = row.GetString("address2")
      .AddressLine3 = row.GetString("address3")
      .AddressLine4 = row.GetString("address4")
      .Telephone = row.GetString("telephone")
      .Analysis1 = row.GetString("analysis_codes1")
      .Analysis2 = row.GetString("analysis_codes2")
      .Analysis3 = row.GetString("analysis_codes3")
      .ItemType = row.GetString("kind")
      .EffectiveDate = row.GetNullableOfDate("dated")
      .DueDate = row.GetNullableOfDate("due_date")
      .AgedDate = If(_useInvoiceDate, .EffectiveDate, .DueDate)
      .UnallocatedAmount = row.GetDouble("unall_amount")
      .VATAmount = row.GetDouble("vat_amount")
      .Period = row.GetString("period")
      .Reference = row.GetString("refernce")
    End With
    Return result
  End Function
End Class
