Namespace Financial

''' <summary>
''' Values are explicit; NoVatCalculation is 0, so it is the default value.
''' </summary>
Public Enum FinancialTransVATMethodEnum
    NoVatCalculation = 0
    VatAddLines = 1
End Enum
End Namespace
