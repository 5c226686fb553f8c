' Carries one purchase-order header: supplier, address, delivery, analysis, memo and search
' fields, plus its detail lines. The detail list and the supplier currency conversion object are
' both created on first read, so neither getter returns Nothing. The detail list is also returned
' as Children for generic base-class code. Because the class has a DataContract, only DataMember
' properties take part in that serialization. DTOField attributes give captions, and some also
' carry a special-property flag.
Imports System.Runtime.Serialization
Imports Prilelia.IxleVo.Finance.Types
Namespace PurchaseOrders
'''Purchase order Header
<DataContract>
<Prilelia.DTO.Base.Attributes.DTOType("Purchase Order Header")>
Public Class POOrderDTO : Inherits Prilelia.DTO.Base.MainBusinessDTO


    ''' <summary>
    ''' This stays Nothing until PODetailDTOList is first read.
    ''' </summary>
    Private _PODetailDTOList As PODetailDTOList = Nothing
    Private _supplierCurrencyConv As CurrencyConvDTO

    ''' <summary>
    ''' LineTotal, ExchangeOperator and the plain properties below lack DataMember, so DataContract
    ''' serialization leaves them out.
    ''' </summary>
    Public Property LineTotal As Double
    Public Property ExchangeOperator As String

    Public ReadOnly Property SupplierCurrencyConv As CurrencyConvDTO
        Get
            ' First read creates an empty CurrencyConvDTO, and repeated reads then share that one
            ' object.
            If _supplierCurrencyConv Is Nothing Then
                _supplierCurrencyConv = New CurrencyConvDTO
            End If
            Return _supplierCurrencyConv
        End Get
    End Property



    ''' <summary>
    ''' Status is not serialized, unlike OrderStatus further down.
    ''' </summary>
    Public Property Status As String

    Public Property TransactionDate As Date

    Public Property ExchangeRate As Double

    Public Property OriginalReqNo As String
    Public Property OriginalReqId As String
    Public Property OriginalPaperReqNo As String
    Public Property HoldIndicator As String

    ''' <summary>
    ''' This is nullable, so Nothing means there is no completion date rather than a default date.
    ''' </summary>
    Public Property DateCompleted As Date?

    Public Property PLCurrency As String
    Public Property CommittedYear As String
    Public Property CommittedFlag As String
    Public Property AmendReqNo As String
    Public Property FirmPlanned As String

    Public Property VATType As String

    Public Property DiscountCategory As String

    Public Property PLCompany As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Use in MRP?")>
    Public Property MRPIncluded As String

    <DataMember>
    Public Property OrderStatus As String

    Public Property NLCompany As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Purchase Order Details", Prilelia.DTO.Base.Attributes.SpecialProperties.ChildrenList)>
    Public ReadOnly Property PODetailDTOList As PODetailDTOList
        Get
            ' The detail list is created with this header as its parent on first read. It is
            ' flagged ChildrenList, matching the Children override below.
            If _PODetailDTOList Is Nothing Then
                _PODetailDTOList = New PODetailDTOList(Me)
            End If
            Return _PODetailDTOList
        End Get
    End Property

    Public Overrides Property Children As Prilelia.DTO.Base.Core.IChildrenList
        Get
            ' Generic code reaching Children gets the same detail list.
            Return PODetailDTOList
        End Get
        Set(value As Prilelia.DTO.Base.Core.IChildrenList)
            ' The detail list cannot be swapped; only its contents can change.
            Throw New NotImplementedException()
        End Set
    End Property

    '############## addition ################ 

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Buyer ID")>
    Public Property BuyerID As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Fax")>
    Public Property Fax As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Contract Rate")>
    Public Property ContractRate As Double?

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Address 1")>
    Public Property Address1 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Address 2")>
    Public Property Address2 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Address 3")>
    Public Property Address3 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Address 4")>
    Public Property Address4 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Address 5")>
    Public Property Address5 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Suppliers Name")>
    Public Property SuppliersName As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Delivery Address 1")>
    Public Property DeliveryAddress1 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Delivery Address 2")>
    Public Property DeliveryAddress2 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Delivery Address 3")>
    Public Property DeliveryAddress3 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Delivery Address 4")>
    Public Property DeliveryAddress4 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Delivery Address 5")>
    Public Property DeliveryAddress5 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Delivery Address 6")>
    Public Property DeliveryAddress6 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Analysis Code A")>
    Public Property Analysis1 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Analysis Code B")>
    Public Property Analysis2 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Analysis Code C")>
    Public Property Analysis3 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Memo 1 - User Defined")>
    Public Property Memo1 As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Memo 2 - User Defined")>
    Public Property Memo2 As String

    '############## addition critera ################ 


    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Order Number", Prilelia.DTO.Base.Attributes.SpecialProperties.CriteriaField)>
    Public Property OrderNumber As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Alpha", Prilelia.DTO.Base.Attributes.SpecialProperties.CriteriaField)>
    Public Property alpha As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Purchase Order Date", Prilelia.DTO.Base.Attributes.SpecialProperties.CriteriaField)>
    Public Property OrderDate As Date?

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Supplier", Prilelia.DTO.Base.Attributes.SpecialProperties.CriteriaField)>
    Public Property Supplier As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Default Project Code")>
    Public Property ProjectCode As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Default Required Date", Prilelia.DTO.Base.Attributes.SpecialProperties.CriteriaField)>
    Public Property RequiredDate As Date?

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("Reference", Prilelia.DTO.Base.Attributes.SpecialProperties.CriteriaField)>
    Public Property Reference As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("DefaultWarehouse")>
    Public Property DefaultWarehouse As String

    <DataMember>
    <Prilelia.DTO.Base.Attributes.DTOField("PriceList")>
    Public Property PriceList As String

    ''' <summary>
    ''' These two supplier-side values are separate from the header's own DiscountCategory and
    ''' VATType and are not DataMembers.
    ''' </summary>
    Public Property SuppliersDiscountCategory As String

    Public Property SupplierVATType As String

End Class
End Namespace
