' Declares the data contracts for invoice batches and their extensions. DA0904 is one group of
' five extra fields. DA0904ExtDTO holds five such groups plus item, supplier and payment
' identifiers. DA1173DTO adds a pay indicator to extended text. PLInvoiceBatchDTO owns the invoice
' list and exposes it both as Children and as the financial Items. It creates new items already
' linked back to the batch. It compares itself with another batch by status, source and each
' invoice in order.
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization
Imports System
Imports Prilelia.DTO.Base
Namespace PL
		<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")> _
		Public Class DA0904
			''' <summary>
			''' Strings start as String.Empty so they are never Nothing. The date and the number
			''' stay Nothing until they are set.
			''' </summary>
			Public Sub New()
				Me.ExtraAnal = String.Empty
				Me.ExtraDesc = String.Empty
				Me.ExtraFlag = String.Empty
			End Sub

			<DataMember()> _
			<DTOFieldAttribute("Analysis")> _
			Public Property ExtraAnal() As String

			<DataMember()> _
			<DTOFieldAttribute("Date")> _
			 Public Property ExtraDate() As Date?

			<DataMember()> _
			<DTOFieldAttribute("Description")> _
			Public Property ExtraDesc() As String

			<DataMember()> _
			<DTOFieldAttribute("Flag")> _
			Public Property ExtraFlag() As String

			<DataMember()> _
			<DTOFieldAttribute("Number")> _
			Public Property ExtraNumber() As Double?

		End Class
End Namespace
Namespace PL

		<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")> _
		Public Class DA0904ExtDTO

			Implements IBusinessObjectWithSource
			''' <summary>
			''' All five project groups and the identifying strings are created up front, so callers
			''' can set nested fields without checking for Nothing.
			''' </summary>
			Public Sub New()
				Me.DA0904Project1 = New DA0904
				Me.DA0904Project2 = New DA0904
				Me.DA0904Project3 = New DA0904
				Me.DA0904Project4 = New DA0904
				Me.DA0904Project5 = New DA0904
				Me.Item = String.Empty
				Me.PaymentReference = String.Empty
				Me.Supplier = String.Empty
			End Sub
			<DataMember()> _
			<DTOFieldAttribute("DA0904 Project 1", SpecialProperties:=SpecialProperties.InitialiseAllItem)> _
			Public Property DA0904Project1() As DA0904

			<DataMember()> _
			<DTOFieldAttribute("DA0904 Project 2", SpecialProperties:=SpecialProperties.InitialiseAllItem)> _
			Public Property DA0904Project2() As DA0904

			<DataMember()> _
			<DTOFieldAttribute("DA0904 Project 3", SpecialProperties:=SpecialProperties.InitialiseAllItem)> _
			Public Property DA0904Project3() As DA0904

			<DataMember()> _
			<DTOFieldAttribute("DA0904 Project 4", SpecialProperties:=SpecialProperties.InitialiseAllItem)> _
			Public Property DA0904Project4() As DA0904

			<DataMember()> _
			<DTOFieldAttribute("DA0904 Project 5", SpecialProperties:=SpecialProperties.InitialiseAllItem)> _
			Public Property DA0904Project5() As DA0904


			''' <summary>
			''' Gets or sets the Invoice Received Date from the dbDateExtra
			''' </summary>
			<DataMember()> _
			<DTOFieldAttribute("Invoice Received Date")> _
			Public Property InvoiceReceivedDate() As Date?

			''' <summary>
			''' Get or Set the Item 
			''' </summary>
			<DataMember()> _
			<DTOFieldAttribute("Item")> _
			Public Property Item() As String

			''' <summary>
			''' Get or Set the Payment Reference
			''' </summary>
			<DataMember()> _
			<DTOFieldAttribute("Payment Reference")> _
			Public Property PaymentReference() As String

			''' <summary>
			''' Get or Set the Supplier
			''' </summary>
			<DataMember()> _
			<DTOFieldAttribute("Supplier")> _
			Public Property Supplier() As String

			''' <summary>
			''' The source ids satisfy IBusinessObjectWithSource. They carry no DataMember, so
			''' data-contract serialization leaves them out.
			''' </summary>
			Public Property SourceId2 As System.Guid Implements IBusinessObjectWithSource.SourceId2

			Public Property SourceId As Object Implements IBusinessObjectWithSource.SourceId

		End Class

End Namespace
Namespace PL
		''' <summary>
		''' Only PayIndicator is marked for the DTO and serialization attributes. Both source ids
		''' serve the interface only.
		''' </summary>
		Public Class DA1173DTO
			Inherits ExtendedTextDTO
			Implements IBusinessObjectWithSource

			<DataMember()> _
			<DTOFieldAttribute("Pay Indicator")> _
			Public Property PayIndicator() As String

			Public Property SourceId2 As System.Guid Implements IBusinessObjectWithSource.SourceId2

			Public Property SourceId As Object Implements IBusinessObjectWithSource.SourceId
		End Class
End Namespace
Namespace PL
		''' <summary>
		''' KnownType lets a MainBusinessDTO instance be serialized where this base type is
		''' declared.
		''' </summary>
		<KnownType(GetType(MainBusinessDTO))> _
		<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")> _
		Public Class PLInvoiceBaseDTO
			Inherits Financial.FinancialBaseDTO(Of PLInvoice.DTO.PLInvoiceBatchList)

		End Class
End Namespace

Namespace PL

		<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")> _
		Public Class PLInvoiceBatchDTO
			Inherits Financial.FinancialBatchDTO

#Region " Properties "

			''' <summary>
			''' Clearing the field means the PLInvoiceList getter builds the list, with this batch
			''' as parent, on first access.
			''' </summary>
			Public Sub New()
				_plInvoiceList = Nothing
			End Sub

			''' <summary>
			''' Children is the same list as PLInvoiceList. The setter discards its argument, so the
			''' list can only be replaced through PLInvoiceList.
			''' </summary>
			<DataMember()> _
			Public Overrides Property Children() As IChildrenList
				Get
					Return Me.PLInvoiceList
				End Get
				Set(ByVal Value As IChildrenList)
				End Set
			End Property

			''' <summary>
			''' Gets or sets the BatchNo from the dbNBatchNumbe
			''' </summary>
			<DataMember()> _
			<DTOFieldAttribute("Batch Number", 8, SpecialProperties.IsKey)> _
			Public Overrides Property BatchNo() As String
				Get
					Return _BatchNo
				End Get
				Set(ByVal value As String)
					_BatchNo = value
				End Set
			End Property
			Private _BatchNo As String

			''' <summary>
			''' Gets or sets the RegBatch from the dbFRegistered
			''' </summary>
			<DataMember()> _
			<DTOFieldAttribute("Registered Batch", 1)> _
			Public Property RegBatch() As String
				Get
					Return _RegBatch
				End Get
				Set(ByVal value As String)
					_RegBatch = value
				End Set
			End Property
			Private _RegBatch As String

			''' <summary>
			''' Gets or sets the Status from the dbNEDIStatus
			''' </summary>
			Property Status() As String
				Get
					Return _Status
				End Get
				Set(ByVal value As String)
					_Status = value
				End Set
			End Property
			Private _Status As String

			''' <summary>
			''' Gets or sets the OriginalBatchNo from the dbNOrigBatch
			''' </summary>
			Public Property OriginalBatchNo() As String
				Get
					Return _OriginalBatchNo
				End Get
				Set(ByVal value As String)
					_OriginalBatchNo = value
				End Set
			End Property
			Private _OriginalBatchNo As String

			<DataMember()> _
			<DTOFieldAttribute("PL Invoices", SpecialProperties.InitialiseAllowNewItems Or SpecialProperties.ChildList)> _
			Public Property PLInvoiceList() As PLInvoiceList
				Get
					If _plInvoiceList Is Nothing Then
						_plInvoiceList = New PLInvoiceList(Me)
					End If
					Return _plInvoiceList
				End Get
				Set(ByVal value As PLInvoiceList)
					_plInvoiceList = value
					_plInvoiceList.SetParent(Me)
				End Set
			End Property
			Private _plInvoiceList As PLInvoiceList

			''' <summary>
			''' Returns the backing field, not the lazy property. It is Nothing until PLInvoiceList
			''' has been read or set.
			''' </summary>
			Public Overrides ReadOnly Property Items() As System.Collections.Generic.IEnumerable(Of Types.Financial.IFinancialTransItem)
				Get
					Return _plInvoiceList
				End Get
			End Property

			''' <summary>
			''' Reading PLInvoiceList ensures the list exists. The new invoice gets Batch set to
			''' this batch before it is appended, so both directions of the link hold.
			''' </summary>
			Public Overrides Function CreateItem() As Types.Financial.IFinancialTransItem

				Dim item As New PLInvoiceDTO

				item.Batch = Me
				Me.PLInvoiceList.Add(item)

				Return item

			End Function


#End Region


			''' <summary>
			''' Another batch is equal only if the status, SourceID and invoice count all match and
			''' every invoice equals its counterpart at the same index. For example, two batches
			''' with two invoices each need item 0 to equal item 0 and item 1 to equal item 1. Any
			''' other object falls back to the base comparison.
			''' </summary>
			Public Overrides Function Equals(ByVal obj As Object) As Boolean

				Dim cbBatchDTO As PLInvoiceBatchDTO = TryCast(obj, PLInvoiceBatchDTO)
				If Not cbBatchDTO Is Nothing Then
					If cbBatchDTO.Status <> Me.Status Then
						Return False
					ElseIf cbBatchDTO.SourceID <> Me.SourceID Then
						Return False
					ElseIf cbBatchDTO.PLInvoiceList.Count() <> Me.PLInvoiceList.Count() Then
						Return False
					Else
						Dim i As Integer = 0
						' Each item is cast to FinancialTransItemDTO and compared by position with
						' this batch's Items.
						For Each item As Financial.FinancialTransItemDTO In cbBatchDTO.Items
							If Not item.Equals(Me.Items(i)) Then
								Return False
							End If
							i += 1
						Next

						Return True
					End If
				Else
					Return MyBase.Equals(obj)
				End If

			End Function

		End Class
End Namespace
