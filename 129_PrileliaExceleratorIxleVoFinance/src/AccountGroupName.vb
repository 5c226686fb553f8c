''' <summary>
''' Holds the fixed captions for account field groups, such as credit, VAT, bank, location, payment,
''' shipping, notes and contact sections, as string constants, so every caller compares against one
''' spelling. S1000V4Ranges is kept apart from the group captions and serves spreadsheet version
''' checks rather than naming a group.
''' </summary>
Public Module AccountGroupName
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
    Public Const Contact As String = "Contact"

    'Used in the checking of the version numbers of spreadsheets.
    Public Const S1000V4Ranges As String = "S1000V4Ranges"

End Module
