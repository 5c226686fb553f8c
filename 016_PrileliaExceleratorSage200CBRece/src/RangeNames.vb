' Holds the fixed name strings the add-in uses for cash book receipt fields. Header names share
' the CBReceiptDTO. prefix and line names share CBReceiptDetailDTO., so a field present at both
' levels, such as TransactionDate, gets two distinct strings.
Namespace Prilelia.Excelerator.Sage200.CBReceipts

Public Module RangeNames   ' Module to contain all the range names used in the Add-In.

    ''' <summary>
    ''' The constant name and its value differ here (Bank versus BankReference), as with ChequeValue
    ''' and ChargeRate below; anything matching on the text must use the value.
    ''' </summary>
    Public Const Bank As String = "CBReceiptDTO.BankReference"
    Public Const BankName As String = "CBReceiptDTO.BankName"
    Public Const SortCode As String = "CBReceiptDTO.SortCode"
    Public Const AccountNumber As String = "CBReceiptDTO.AccountNumber"
    Public Const InstrumentNo As String = "CBReceiptDTO.InstrumentNo"
    Public Const ChequeNo As String = "CBReceiptDTO.ChequeNo"
    Public Const SecondReference As String = "CBReceiptDTO.SecondReference"
    Public Const TransactionDate As String = "CBReceiptDTO.TransactionDate"
    Public Const Narrative As String = "CBReceiptDTO.Narrative"
    Public Const ChequeValue As String = "CBReceiptDTO.ChequeAmount"
    Public Const GoodsAmount As String = "CBReceiptDTO.GoodsAmount"
    Public Const ChequeCurrency As String = "CBReceiptDTO.ChequeCurrency"
    Public Const TaxCode As String = "CBReceiptDTO.TaxCode"
    Public Const TaxAmount As String = "CBReceiptDTO.TaxAmount"

    ''' <summary>
    ''' Detail names reuse header suffixes such as GoodsAmount and TaxCode, and only the prefix
    ''' keeps them apart.
    ''' </summary>
    Public Const AccountCode As String = "CBReceiptDetailDTO.AccountCode"
    Public Const CostCentre As String = "CBReceiptDetailDTO.CostCentre"
    Public Const Department As String = "CBReceiptDetailDTO.Department"
    Public Const Reference As String = "CBReceiptDetailDTO.Reference"
    Public Const Description As String = "CBReceiptDetailDTO.Description"
    Public Const TransactionDateDetail As String = "CBReceiptDetailDTO.TransactionDate"
    Public Const GoodsAmountDetail As String = "CBReceiptDetailDTO.GoodsAmount"
    Public Const TaxCodeDetail As String = "CBReceiptDetailDTO.TaxCode"
    Public Const TaxAmountDetail As String = "CBReceiptDetailDTO.TaxAmount"
    Public Const ValueToBill As String = "CBReceiptDetailDTO.ValueToBill"
    Public Const TransactionAnalysisCode As String = "CBReceiptDetailDTO.TransactionAnalysisCode"
    Public Const ChargeRate As String = "CBReceiptDetailDTO.TaxRate"
    Public Const GrossAmount As String = "CBReceiptDetailDTO.GrossAmount"
    Public Const ChargesType As String = "CBReceiptDetailDTO.ChargesType"

    ''' <summary>
    ''' Dates is the only constant here without a DTO prefix.
    ''' </summary>
    Public Const Dates As String = "Dates"

    ''' <summary>
    ''' Unlike the constants above, these are read-write module properties with default values, so
    ''' any code can reassign them at run time and every later reader sees the change; they cannot
    ''' appear where a constant expression is required.
    ''' </summary>
    Public Property CBReceiptHeader As String = "CBReceipts"
    Public Property CBReceiptDetail As String = "CBReceiptsDetail"
    Public Property NonStandardCurrency As String = "NonStandardCurrency"
    Public Property StandardDetailCurrency As String = "StandardDetailCurrency"
    Public Property NonStandardDetailCurrency As String = "NonStandardDetailCurrency"
    Public Property ProjectAnalysisDetails As String = "ProjectAnalysisDetails"
    Public Property ProjectAnalysisHeader As String = "ProjectAnalysis"

End Module

End Namespace
