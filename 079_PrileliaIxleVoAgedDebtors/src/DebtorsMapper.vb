' Maps one debtors query row to an aged debtors item. The base mapper fills the shared fields
' first, then the customer, order, classification, item and year columns are read by name. The
' reader passed in must be a NullMappingDataReader, or the cast fails.
Imports Prilelia.IxleVo.Finance.Types.Data
Imports System.Data
Imports Prilelia.API.Framework.Data

Friend Class DebtorsMapper
  Inherits AgedDebtorsAccountInvoiceMapper(Of Finance.Types.SL.Debtors.AgedDebtorsDTO)

  Public Sub New(useInoiceDate As Boolean)
    MyBase.New(useInoiceDate)

  End Sub
  Public Overrides Function MapRow(reader As IDataReader, rowNum As Integer) As Finance.Types.SL.Debtors.AgedDebtorsDTO
    Dim result = MyBase.MapRow(reader, rowNum)

    Dim nullReader = CType(reader, NullMappingDataReader)
    With result
      .Amount = nullReader.GetDouble("amount")
      .AccountCode = nullReader.GetString("customer")
      .CustomerOrderNo = nullReader.GetString("customer_order_num")
      .CustomerClass = nullReader.GetString("class")
      .CustomerCreditControl = nullReader.GetString("credit_controller")
      .CustomerRegion = nullReader.GetString("region")
      .CustomerTerritory = nullReader.GetString("territory")
      .ItemNumber = nullReader.GetString("item_no")
      .Year = nullReader.GetString("slyear")


    End With

    Return result

  End Function

End Class
