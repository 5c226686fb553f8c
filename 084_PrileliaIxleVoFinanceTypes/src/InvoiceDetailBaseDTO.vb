' Abstract base for invoice detail lines that adds job and expense codes, each with attribute
' number 10, to FinancialTransDetailDTO and overrides ItemDTO as an auto-property.
Imports System.Runtime.Serialization

<DataContractAttribute(Namespace:="http://www.prilelia.co.uk/IxleVo")> _
Public MustInherit Class InvoiceDetailBaseDTO
    Inherits Prilelia.IxleVo.Finance.Types.Financial.FinancialTransDetailDTO

    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Job Code", 10)> Public Property JobCode As String
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Expense Code", 10)> Public Property ExpenseCode As String
    Public Overrides Property ItemDTO As Prilelia.IxleVo.Finance.Types.Financial.IFinancialTransItem

End Class
