' Holds extra invoice data for one account and item: five complex extra elements, a received date,
' the item and a payment reference. These members are exchanged through DataContract serialization
' and labelled by DTOField attributes. The two source identifiers come from
' IBusinessObjectWithSource and are not data members, so they are not serialized.
Imports System.Runtime.Serialization
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Interfaces.Types
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Financial
 
<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public Class InvoiceExtraDTO

    Implements IBusinessObjectWithSource
    ''' <summary>
    ''' Gives new instances non-null elements and empty strings so callers can set sub-fields
    ''' straight away; DataContract deserialization skips constructors, so deserialized instances
    ''' get only what the data carries.
    ''' </summary>
    Sub New()
        Me.InvoiceExtra1 = New InvoiceExtraElementDTO
        Me.InvoiceExtra2 = New InvoiceExtraElementDTO
        Me.InvoiceExtra3 = New InvoiceExtraElementDTO
        Me.InvoiceExtra4 = New InvoiceExtraElementDTO
        Me.InvoiceExtra5 = New InvoiceExtraElementDTO
        Me.Item = String.Empty
        Me.PaymentReference = String.Empty
        Me.Account = String.Empty
    End Sub

    <DataMember>
    <DTOFieldAttribute("Invoice Extra 1", SpecialProperties:=SpecialProperties.PromptOnNewRec Or SpecialProperties.ComplexType)>
    Public Property InvoiceExtra1() As InvoiceExtraElementDTO
    <DataMember>
    <DTOFieldAttribute("Invoice Extra 2", SpecialProperties:=SpecialProperties.PromptOnNewRec Or SpecialProperties.ComplexType)>
    Public Property InvoiceExtra2() As InvoiceExtraElementDTO

    <DataMember>
    <DTOFieldAttribute("Invoice Extra 3", SpecialProperties:=SpecialProperties.PromptOnNewRec Or SpecialProperties.ComplexType)>
    Public Property InvoiceExtra3() As InvoiceExtraElementDTO
    <DataMember>
    <DTOFieldAttribute("Invoice Extra 4", SpecialProperties:=SpecialProperties.PromptOnNewRec Or SpecialProperties.ComplexType)>
    Public Property InvoiceExtra4() As InvoiceExtraElementDTO

    <DataMember>
    <DTOFieldAttribute("Invoice Extra 5", SpecialProperties:=SpecialProperties.PromptOnNewRec Or SpecialProperties.ComplexType)>
    Public Property InvoiceExtra5() As InvoiceExtraElementDTO

    ''' <summary>
    ''' Nullable, so an invoice with no received date stays distinct from every real date.
    ''' </summary>
    <DataMember>
    <DTOFieldAttribute("Invoice Received Date")>
    Public Property InvoiceReceivedDate() As Date?

    <DataMember>
    <DTOFieldAttribute("Item")>
    Public Property Item() As String

    <DataMember>
    <DTOFieldAttribute("Payment Reference", 30)>
    Public Property PaymentReference() As String

    <DataMember>
    <DTOFieldAttribute("Account")>
    Public Property Account() As String

    ''' <summary>
    ''' Without DataMember these identifiers are left out of serialization under the DataContract
    ''' attribute, so they must be set again after a round trip.
    ''' </summary>
    Public Property SourceId As Object Implements IBusinessObjectWithSource.SourceID
    Public Property SourceId2 As Guid Implements IBusinessObjectWithSource.SourceID2


End Class

End Namespace
