Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization

''' <summary>
''' Members get no explicit values, so they are numbered 0 to 3 in declaration order, and reordering
''' them changes every number.
''' </summary>
<Flags()>
<DataContract(Namespace:="http://www.prilelia.example/IxleVo")>
Public Enum CustomerStatus
    <EnumMember()>
    <DTOField("Active", 0)> Active
    <EnumMember()>
    <DTOField("OperateCredit", 1)> OperateCredit
    <EnumMember()>
    <DTOField("CreditHold", 2)> CreditHold
    <EnumMember()>
    <DTOField("Closed", 3)> Closed
End Enum
