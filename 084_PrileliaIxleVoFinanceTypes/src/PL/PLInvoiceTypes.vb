' Declares the invoice detail line DTO, which is tied to its owning PLInvoiceDTO, and the
' collection of detail lines bound to that invoice as parent. The generic ItemDTO contract goes
' through the typed PLInvoiceDTO property, so both views share one field.
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization
Imports System
Imports Prilelia.DTO.Base

Namespace PL

<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")> _
Public Class PLInvoiceDetailDTO
	Inherits InvoiceDetailBaseDTO


#Region " Properties "


	Public Property PLInvoiceDTO() As PLInvoiceDTO
		Get
			' Throws instead of returning Nothing. The owning invoice must be assigned before this
			' property or ItemDTO is read.
			If _plInvoiceDTO Is Nothing Then Throw New Exception("PLInvoiceDetailDTO PLInvoiceDTO not initialised")
			Return _plInvoiceDTO
		End Get
		Set(ByVal value As PLInvoiceDTO)
			_plInvoiceDTO = value
		End Set
	End Property
	Private _plInvoiceDTO As PLInvoiceDTO

	''' <summary>
	''' Maps the interface-typed item onto the typed invoice property. DirectCast throws
	''' InvalidCastException if the value is not a PLInvoiceDTO.
	''' </summary>
	Public Overrides Property ItemDTO() As Financial.IFinancialTransItem
		Get
			Return Me.PLInvoiceDTO
		End Get
		Set(ByVal value As Financial.IFinancialTransItem)
			Me.PLInvoiceDTO = DirectCast(value, PLInvoiceDTO)
		End Set
	End Property

	'dbPrImmOrdNo
	Public Property PurchaseOrder() As String

	''' <summary>
	''' Gets or sets the vat code from the dbNVatCode
	''' </summary>
	<DataMember()> _
	<DTOFieldAttribute("VAT Code", 3)> _
	Public Overrides Property VATCode() As String
		Get
			Return _VATCode
		End Get
		Set(ByVal value As String)
			_VATCode = value
		End Set
	End Property
	Private _VATCode As String

	''' <summary>
	''' Gets or sets the RetentionType from the dbSRettnType
	''' </summary>
	<DataMember()> _
	<DTOFieldAttribute("Retention Type", 10)> _
	Public Property RetentionType() As String
		Get
			Return _RetentionType
		End Get
		Set(ByVal value As String)
			_RetentionType = value
		End Set
	End Property
	Private _RetentionType As String

	''' <summary>
	''' Gets or sets the RetentionCode from the dbSRettnCode
	''' </summary>
	<DataMember()> _
	<DTOFieldAttribute("Retention Code", 3)> _
	Public Property RetentionCode() As String
		Get
			Return _RetentionCode
		End Get
		Set(ByVal value As String)
			_RetentionCode = value
		End Set
	End Property
	Private _RetentionCode As String

	''' <summary>
	''' Gets or sets the RetentionAmount from the dbFRettnAmoun
	''' </summary>
	<DataMember()> _
	<DTOFieldAttribute("Retention Amount")> _
	Public Property RetentionAmount() As String
		Get
			Return _RetentionAmount
		End Get
		Set(ByVal value As String)
			_RetentionAmount = value
		End Set
	End Property
	Private _RetentionAmount As String

#End Region
End Class

<CollectionDataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")> _
Public Class PLInvoiceDetailList
	Inherits BusinessListBase(Of PLInvoiceDetailDTO)
	''' <summary>
	''' Records the owning invoice as the list's parent. The protected constructor leaves the parent
	''' unset.
	''' </summary>
	Public Sub New(ByVal parent As PLInvoiceDTO)

		Me.SetParent(parent)

	End Sub
	Protected Sub New()
		'Default Constructor
	End Sub

End Class

End Namespace
