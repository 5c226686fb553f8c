' Holds a purchase-order user's identity, department, phone and the names in their approval chain.
' POUserDTO adds monetary limits and permission flags. Both classes share the same data-contract
' namespace, so a serialized POUserDTO carries the base members as well.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes

Namespace PO
    ''' <summary>
    ''' DTO class for users
    ''' </summary>
    <DataContract([Namespace]:="http://www.prilelia.example/IxleVo")>
    Public Class POUserBaseDTO

        <DataMember()>
        Public Property ID() As String

        <DataMember()>
        Public Property Name() As String

        <DataMember()>
        Public Property Department() As String

        <DataMember()>
        Public Property PhoneNumber() As String

        <DataMember()>
        Public Property FinalAuthoriser() As String

        <DataMember()>
        Public Property BudgetManager() As String

        <DataMember()>
        Public Property Manager() As String
    End Class

    <DataContract([Namespace]:="http://www.prilelia.example/IxleVo")>
    Public Class POUserDTO
        Inherits POUserBaseDTO
        ''' <summary>
        ''' The limits are non-nullable Double, so an unset limit reads 0.
        ''' </summary>
        <DataMember()>
        Public Property InvoiceLimit() As Double

        <DataMember()>
        Public Property OrderLimit() As Double

        <DataMember()>
        Public Property RequisitionLimit() As Double

        ''' <summary>
        ''' The Allow flags default to False when not supplied.
        ''' </summary>
        <DataMember()>
        Public Property AllowRequisition() As Boolean

        <DataMember()>
        Public Property AllowBuyer() As Boolean

        <DataMember()>
        Public Property AllowBudget() As Boolean

        <DataMember()>
        Public Property AllowFinal() As Boolean

        <DataMember()>
        Public Property AllowInvoice() As Boolean

    End Class
End Namespace
