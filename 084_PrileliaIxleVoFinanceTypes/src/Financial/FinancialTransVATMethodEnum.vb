Namespace Financial

''' <summary>
''' Values are explicit; NoVatCalculation is 0, so it is the default value.
''' </summary>
Public Enum FinancialTransVATMethodEnum
    NoVatCalculation = 0
    VatAddLines = 1
    ' VAT taken as given on the lines.
    Manual = NoVatCalculation
    NotCalculated = NoVatCalculation
    Value = NoVatCalculation
    Values = NoVatCalculation
    Exclusive = NoVatCalculation
    Goods = NoVatCalculation
    GoodsRet = NoVatCalculation
    CashAccounting = NoVatCalculation
    ' VAT calculated and added as VAT lines.
    Automatic = VatAddLines
    CalculatedFromHeader = VatAddLines
    Gross = VatAddLines
    Line = VatAddLines
End Enum
End Namespace
