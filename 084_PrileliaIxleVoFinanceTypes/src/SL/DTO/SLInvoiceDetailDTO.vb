' Defines an invoice detail line and two list types that hold such lines under an SLInvoiceDTO
' parent. A detail links back to its invoice through SLInvoiceDTO, which throws if it is read
' before it is set. ItemDTO exposes the same link under the base-class IFinancialTransItem type.
' The properties added from Commodity onwards have no DataMember attribute, so data-contract
' serialization leaves them out.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace SL.DTO

    <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
  Public Class SLInvoiceDetailDTO
        Inherits InvoiceDetailBaseDTO


        Private _sLInvoiceDTO As SLInvoiceDTO

        Public Property SLInvoiceDTO As SLInvoiceDTO
            Get
                ' The owning invoice must be assigned before this is read; reading it first throws
                ' an exception rather than returning Nothing.
                If _sLInvoiceDTO Is Nothing Then
                    Throw New Exception("SLInvoiceDetailDTO SLInvoiceDTO not initialised")
                End If
                Return _sLInvoiceDTO
            End Get
            Set(value As SLInvoiceDTO)
                _sLInvoiceDTO = value
            End Set
        End Property

        Public Overrides Property ItemDTO As IFinancialTransItem
            Get
                Return Me.SLInvoiceDTO
            End Get
            Set(value As IFinancialTransItem)
                ' CType needs an SLInvoiceDTO, so passing any other IFinancialTransItem throws a
                ' cast exception.
                Me.SLInvoiceDTO = CType(value, SLInvoiceDTO)
            End Set
        End Property

        <DTOFieldOverride(Attributes.OverrideType.SystemNumber, True)>
        Public Overrides Property CurrNonRecoverableVat As Double?

        <DataMember>
        <DTOField("Narrative for line", 30)>
        Public Overrides Property Description As String



    Public Property Commodity As String

    Public Property CountryOrigin As String

    Public Property CSSDState As String

    Public Property DeliveryTerms As String

    Public Property HeldHere As String

    Public Property ProcessIndicator As String

    Public Property Nature As String

    Public Property ProductGfp As String

    Public Property SSdstate As String

    Public Property LocalValueProcess As Nullable(Of Decimal)

    ''' <summary>
    ''' DefaultValue only records a default for tools that read it; the property still starts as
    ''' Nothing.
    ''' </summary>
    <DefaultValue("Y")>
    Public Property StatInd As String

    Public Property WarehouseGfp As String

    Public Property SuppUnitQty As Nullable(Of Decimal)

    Public Property TranValProcess As Nullable(Of Decimal)

    Public Property WeightKg As Nullable(Of Decimal)

    Public Property TransportMode As String

    Public Property TranKey As String

    Public Property Spare As String

End Class

    <CollectionDataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
Public Class SLInvoiceDetailDTOList

    Inherits BusinessListBase(Of SLInvoiceDetailDTO)
    ''' <summary>
    ''' Outside derived types, these lists can only be created through this constructor, which sets
    ''' the parent invoice; the other list type below works the same way.
    ''' </summary>
    Public Sub New(parent As SLInvoiceDTO)

        SetParent(parent)
    End Sub
    Protected Sub New()

    End Sub

End Class
    <CollectionDataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
    Public Class SLInvoiceDetailList
        Inherits BusinessListBase(Of SLInvoiceDetailDTO)
        Public Sub New(parent As SLInvoiceDTO)

            SetParent(parent)
        End Sub
        Protected Sub New()

        End Sub

    End Class

End Namespace
