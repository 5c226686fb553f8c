''' <summary>
''' Collects string keys for invoice groups: two project names, an extra group with five numbered
''' subgroups, and a settlement discount group with four numbered entries. The numbered constants
''' differ only by their trailing digit. Code that builds or compares these names by index must
''' match the exact spellings, including the space before each digit in the discount names.
''' </summary>
Public Module InvoiceGroupNames

    ''' <summary>
    ''' Solo 4 variables for SageFind 
    ''' </summary>
    Public Const DA0370 As String = "DA0370 Project"
    Public Const DA1173 As String = "DA1173 Project"

    'Solo 5
    Public Const InvoiceExtraGroup As String = "InvoiceExtraGroup"
    Public Const InvoiceExtraSubGroup1 As String = "InvoiceExtraSubGroup1"
    Public Const InvoiceExtraSubGroup2 As String = "InvoiceExtraSubGroup2"
    Public Const InvoiceExtraSubGroup3 As String = "InvoiceExtraSubGroup3"
    Public Const InvoiceExtraSubGroup4 As String = "InvoiceExtraSubGroup4"
    Public Const InvoiceExtraSubGroup5 As String = "InvoiceExtraSubGroup5"

    ''' <summary>
    ''' Settlement Discount has introduced and found in Creditors and Debtors Invoice
    ''' </summary>
    ''' <remarks></remarks>
    Public Const SettlementDiscounts As String = "Settlement Discount"
    Public Const SettlementDiscount1 As String = "Settlement Discount 1"
    Public Const SettlementDiscount2 As String = "Settlement Discount 2"
    Public Const SettlementDiscount3 As String = "Settlement Discount 3"
    Public Const SettlementDiscount4 As String = "Settlement Discount 4"

End Module
