' Maps one creditors query row to an aged creditors item. The base mapper fills the shared fields
' first, then the supplier, amount, item, year, terms and category columns are read by name. The
' reader must be a NullMappingDataReader, or the cast fails.
Imports Prilelia.IxleVo.Finance.Types.Data
Imports System.Data
Imports Prilelia.API.Framework.Data

Friend Class CreditorsMapper
  Inherits AgedDebtorsAccountInvoiceMapper(Of Finance.Types.PL.Creditors.AgedCreditorsDTO)

  Public Sub New(useInoiceDate As Boolean)
    MyBase.New(useInoiceDate)

  End Sub

  Public Overrides Function MapRow(reader As IDataReader, rowNum As Integer) As Finance.Types.PL.Creditors.AgedCreditorsDTO
    Dim result = MyBase.MapRow(reader, rowNum)

    Dim nullReader = CType(reader, NullMappingDataReader)
    With result
      .AccountCode = nullReader.GetString("supplier")
      .Amount = nullReader.GetDouble("local_amount")
      .ItemNumber = nullReader.GetString("item")
      .Year = nullReader.GetString("plyear")
      .PaymentTerms = nullReader.GetString("pay_terms")
      .Category = nullReader.GetString("supplier_category")

    End With

    Return result

  End Function
End Class
