Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.Receipts

''' <summary>
''' The receipt audit (porecp2m): one row a saved receipt batch under its transaction (GRN)
''' number, with the supplier, receipt date, the supplier's delivery and shipping references,
''' comments, default lot number and user. STGrnNextNumber skips the numbers held here.
''' </summary>
Public Class AuditDAO
    Inherits SageBaseDAO
    Implements IAuditDAO

    Public Sub New()
        MyBase.New(SageModules.PurchaseOrderProcessing)
    End Sub

    Public Sub Save(poReceiptBatchDTO As POReceiptBatchDTO) Implements IAuditDAO.Save
        Dim parameters = CreateDbParametersBuilder()
        With poReceiptBatchDTO
            parameters.Create().Name("receipt_no").Type(DbType.String).Value(.TransactionNo)
            parameters.Create().Name("supplier").Type(DbType.String).Value(If(.Supplier, ""))
            parameters.Create().Name("receipt_date").Type(DbType.DateTime).Value(.ReceiptDate)
            parameters.Create().Name("delivery_no").Type(DbType.String).Value(If(.SuppliersDeliveryNumber, ""))
            parameters.Create().Name("shipping_ref").Type(DbType.String).Value(If(.ShippingReference, ""))
            parameters.Create().Name("comments").Type(DbType.String).Value(If(.Comments, ""))
            parameters.Create().Name("lot_number").Type(DbType.String).Value(If(.DefaultLotNo, ""))
            parameters.Create().Name("user_id").Type(DbType.String).Value(If(.Username, ""))
        End With
        AdoTemplate.ExecuteNonQuery(CommandType.Text, "insert into " & FullTableName("porecp2m") &
            " (receipt_no, supplier, receipt_date, delivery_no, shipping_ref, comments, lot_number, user_id)" &
            " values (@receipt_no, @supplier, @receipt_date, @delivery_no, @shipping_ref, @comments, @lot_number, @user_id)", parameters.GetParameters())
    End Sub
End Class
