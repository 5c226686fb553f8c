''' <summary>
''' Declares string constants that name range groups and price list groups, including the SOP, POP
''' and account groups and the SOP and POP detail groups, plus the display text "Price List".
''' </summary>
Public Module GroupName
    Public Const SOPGroup As String = "SOPGroup"
    Public Const POPGroup As String = "POPGroup"
    Public Const PriceListBase As String = "PriceListBase"
    Public Const SOPPOPGroup As String = "SOPPOPGroup"
    Public Const AccountGroup As String = "AccountGroup"
    Public Const PriceListGroup As String = "PriceListGroup"
    Public Const PriceListDetailGroup As String = "PriceListDetailGroup"

    Public Const PriceListText As String = "Price List"
    Public Const PriceListPOP As String = "PriceListPOP"
    Public Const PriceListSOP As String = "PriceListSOP"
    Public Const PriceListSOPDetail As String = "PriceListSOPDetail"
    Public Const PriceListPOPDetail As String = "PriceListPOPDetail"
End Module
