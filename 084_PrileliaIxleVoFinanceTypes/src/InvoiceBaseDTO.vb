' Abstract base for invoice records that extends FinancialTransItemDTO with a due date, user
' stamp, references, five settlement discount slots and an extra-information object. Properties
' marked DataMember belong to the data contract in the namespace below. UserName and Control carry
' neither DataMember nor DTOField, so DataContractSerializer leaves them out. The discount slots
' and InvoiceExtra are created with New in each constructed instance, so they start non-null.
' DataContractSerializer runs no constructors, so after deserialization they hold only what the
' payload supplied.
Imports System.Runtime.Serialization

''' <summary>
''' The namespace is part of the contract name, so changing it stops existing serialized data and
''' clients from matching.
''' </summary>
<DataContractAttribute(Namespace:="http://www.prilelia.co.uk/IxleVo")> _
Public MustInherit Class InvoiceBaseDTO
    Inherits Prilelia.IxleVo.Finance.Types.Financial.FinancialTransItemDTO
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Due Date")> Public Property DueDate As DateTime?
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Alpha")> Public Property Alpha As String
    ''' <summary>
    ''' Not a DataMember, so the value is local to the object and is not part of the serialized
    ''' contract.
    ''' </summary>
    Public Property UserName As String
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("UserDate")> Public Property UserDate As DateTime?
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("UserTime")> Public Property UserTime As String
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Transaction Short Name")> Public Property ShortName As String
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Second Reference")> Public Property SecondReference As String
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Settlement Category (for Settlement Discounts)")> Public Property SettlementCategory As String
    ''' <summary>
    ''' Flagged TreatAsOneItem instead of a length; the same pattern repeats for all five slots and
    ''' InvoiceExtra.
    ''' </summary>
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Settlement Discount 1", Prilelia.DTO.Base.Attributes.SpecialProperties.TreatAsOneItem)> Public Property SettlementDiscount1 As New Prilelia.IxleVo.Finance.Types.Financial.SettlementDiscountDTO
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Settlement Discount 2", Prilelia.DTO.Base.Attributes.SpecialProperties.TreatAsOneItem)> Public Property SettlementDiscount2 As New Prilelia.IxleVo.Finance.Types.Financial.SettlementDiscountDTO
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Settlement Discount 3", Prilelia.DTO.Base.Attributes.SpecialProperties.TreatAsOneItem)> Public Property SettlementDiscount3 As New Prilelia.IxleVo.Finance.Types.Financial.SettlementDiscountDTO
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Settlement Discount 4", Prilelia.DTO.Base.Attributes.SpecialProperties.TreatAsOneItem)> Public Property SettlementDiscount4 As New Prilelia.IxleVo.Finance.Types.Financial.SettlementDiscountDTO
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Settlement Discount 5", Prilelia.DTO.Base.Attributes.SpecialProperties.TreatAsOneItem)> Public Property SettlementDiscount5 As New Prilelia.IxleVo.Finance.Types.Financial.SettlementDiscountDTO
    ''' <summary>
    ''' Like UserName, this has no attributes and stays outside the contract.
    ''' </summary>
    Public Property Control As String
    ''' <summary>
    ''' Overridable, so a derived invoice type can redefine the extra-information property.
    ''' </summary>
    <DataMember()> <Prilelia.DTO.Base.Attributes.DTOField("Extra Invoice Information", Prilelia.DTO.Base.Attributes.SpecialProperties.TreatAsOneItem)> Public Overridable Property InvoiceExtra As New Prilelia.IxleVo.Finance.Types.Financial.InvoiceExtraDTO

End Class
