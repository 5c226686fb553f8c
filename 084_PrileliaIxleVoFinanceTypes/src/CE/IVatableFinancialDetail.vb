' The minimal VAT fields shared by financial detail lines; IFinancialTransDetail inherits it.
Namespace CE
Public Interface IVatableFinancialDetail

    Property VATCode As String

    Property GoodsVATIndicator As String

End Interface
End Namespace
