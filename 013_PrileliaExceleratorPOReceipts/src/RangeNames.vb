''' <summary>
''' Holds the range names used by older receipt workbooks. The metadata source assigns them to
''' fields as previous range names, so those workbooks still map onto the current columns.
''' </summary>
Public Module RangeNames

   ''' <summary>
   ''' These values are matched against range names already saved in existing workbooks, so changing
   ''' one breaks that match.
   ''' </summary>
   Public Const TransNo As String = "transaction_no"
    Public Const Supplierno As String = "supplierno"
    Public Const SuppDelNo As String = "supp_del_no"
    Public Const PONumber As String = "po_number"
    Public Const ReceiptDate As String = "receipt_date"
    Public Const Warehouse As String = "warehouse"
    Public Const Product As String = "product"
    Public Const OutQty As String = "outstanding_qty"
    Public Const RecQty As String = "received_qty"
    Public Const UnitCost As String = "unit_cost"
    Public Const BinNo As String = "bin_no"
    Public Const DefaultLotNo As String = "default_lot_no"
    Public Const LotNo As String = "lot_no"
    Public Const OrderLineNo As String = "order_line_no"
    Public Const Description As String = "description"
    Public Const LongDescription As String = "long_description"
    Public Const POUnit As String = "po_unit"
    Public Const UserName As String = "user_name"
     Public Const MoreToCome As String = "more_to_come"
    Public Const Comment As String = "comment"
    Public Const ShippingRef As String = "shipping_reference"
    Public Const BestBeforeDate As String = "best_before_date"
    Public Const ExpiryDate As String = "expiry_date"
     Public Const InspectedDate As String = "inspected_date"
    Public Const SellByDate As String = "sell_by_date"
    Public Const Inspector As String = "inspector"
    Public Const PassedIndicator As String = "passed_indicator"

    ''' <summary>
    ''' Unlike the other constants, this one is not assigned as a previous range name in the
    ''' metadata source.
    ''' </summary>
    Public Const _BATCH_NO As String = "batch_no"
End Module
