' String constants naming the display groups that the customer spreadsheet metadata registers and
' assigns fields to.
Namespace Prilelia.Excelerator.Sage200.Customers
Public Module GroupNames
    Public Const Documents As String = "Documents"
    Public Const Stationery As String = "Stationery"
    Public Const Billing As String = "Billing"
    Public Const Pricing As String = "Pricing"
    Public Const HeadOffice As String = "Head Office"
End Module
End Namespace
