' Collects the display names of the field groups on a customer record as string constants, so that
' code which groups or labels customer fields can share one spelling. Because they are Const, the
' values are copied into calling code at compile time, so changing a name means rebuilding the
' code that uses it.
Imports Prilelia.IxleVo.Finance
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.Utility

Public Module GroupName
    ' Standard customer file field group names
    Public Const CreditDetails As String = "Credit Details"
    Public Const PricingDelivery As String = "Pricing & Delivery"
    Public Const VATDetails As String = "VAT Details"
    Public Const BankDetails As String = "Bank Details"
    Public Const AnalysisSeverity As String = "Analysis & Severity"
    Public Const References As String = "References"
    Public Const LocationClass As String = "Location & Class"
    Public Const FiguresDates As String = "Figures & Dates"
    Public Const PaymentInvoiceDetails As String = "Payment & Invoice Details"
    Public Const ShippingInformation As String = "Shipping Information"
    Public Const InterestAdministration As String = "Interest & Administration"
    Public Const ECDetails As String = "EC Details"
    Public Const Notes As String = "Notes"
    Public Const Contacts As String = "Contacts"

    ''' <summary>
    ''' Singular, and kept apart from the standard group list above.
    ''' </summary>
    Public Const Contact As String = "Contact"
End Module
