' Reads Sage 200 purchase ledger suppliers and copies their data into SupplierDTO objects, filling
' the supplier-specific parts of TraderBaseSDAO(Of SupplierDTO). The overrides create a new
' SupplierDTO and fill it from a Sage Supplier: attachment descriptions, primary bank, factor
' house and payment group details, and memos. Lookup helpers find suppliers by reference or
' account number. One shared instance is created on the first read of GetInstance.
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Finance.Server.PurchaseLedger
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseLedger
Imports Prilelia.Sage200.Server
Imports Sage.Accounting.PersistentObjects
Imports Sage.Accounting.PurchaseLedger
Imports Sage.Accounting.TradeLedger
Imports Sage.Common.Collections.Generic
Imports Sage.Common.DataAccess
Imports Sage.ObjectStore

Namespace Prilelia.Sage200.Supplier.Server


Public Class SupplierServerDAO
	Inherits TraderBaseSDAO(Of SupplierDTO)

#Region "Constructors"


#End Region

''' <summary>
''' Stays Nothing until SupplierSDAO is first read, then holds the resolved object.
''' </summary>
Private _supplierSDAO As ISupplierSDAO

Public ReadOnly Property SupplierSDAO As ISupplierSDAO
	Get
		If _supplierSDAO Is Nothing Then
			' Resolved once by the key ISupplierSDAO, and later reads return the same reference.
			_supplierSDAO = InstancesManager.Resolve(Of ISupplierSDAO)("ISupplierSDAO")
		End If
		Return _supplierSDAO
	End Get
End Property

#Region "Methods"

	''' <summary>
	''' Filters a new Suppliers collection on the Reference field and returns the first match. The
	''' account reference is used as given, with no trimming or case change.
	''' </summary>
	Friend Function FindSupplier(accountReference As String) As Sage.Accounting.PurchaseLedger.Supplier
		Dim supplierList As Suppliers = SuppliersFactory.Factory.CreateNew()
		supplierList.Query.Filters.Add(New Sage.ObjectStore.Filter("Reference", accountReference))
		supplierList.Find()

		Return supplierList.First
	End Function

#End Region

#Region "Overrides"

	Protected Overrides Function CreateDtoInstance() As SupplierDTO
		Return New SupplierDTO()
	End Function

	Protected Overrides Sub PopulateAttachment(trader As Trader, dto As TraderDTO)
		Dim sageSupplier As Sage.Accounting.PurchaseLedger.Supplier = DirectCast(trader, Sage.Accounting.PurchaseLedger.Supplier)

		' The count is capped at ten because the DTO has ten attachment slots. With 13
		' attachments, i runs 1 to 10 and reads items 0 to 9. With 3, it fills Attachment1 to
		' Attachment3 and leaves the rest unchanged. With none, the loop does not run.
		For i As Integer = 1 To If(sageSupplier.Attachments.Count > 10, 10, sageSupplier.Attachments.Count)
			Dim attachment As SupplierAttachment = sageSupplier.Attachments(i - 1)

			Dim attachmendDesc As String

			' On Sage 2013 and higher the description comes from the FriendlyName field; older
			' versions use Filename.
			If SageVersionProvider.IsSage2013AndHigher() Then
				attachmendDesc = attachment.Fields("FriendlyName").GetString()
			Else
				attachmendDesc = attachment.Fields("Filename").GetString()
			End If

			' Maps the 1-based loop counter onto the numbered DTO property of the same number.
			Select Case i
				Case 1
					dto.Attachment1 = attachmendDesc
				Case 2
					dto.Attachment2 = attachmendDesc
				Case 3
					dto.Attachment3 = attachmendDesc
				Case 4
					dto.Attachment4 = attachmendDesc
				Case 5
					dto.Attachment5 = attachmendDesc
				Case 6
					dto.Attachment6 = attachmendDesc
				Case 7
					dto.Attachment7 = attachmendDesc
				Case 8
					dto.Attachment8 = attachmendDesc
				Case 9
					dto.Attachment9 = attachmendDesc
				Case 10
					dto.Attachment10 = attachmendDesc
				Case Else
			End Select

		Next

	End Sub

	Protected Overrides Sub PopulateExtra(trader As Trader, dto As TraderDTO)
		' DirectCast throws InvalidCastException if trader is not a Sage Supplier or dto is not a
		' SupplierDTO.
		Dim sageSupplier As Sage.Accounting.PurchaseLedger.Supplier = DirectCast(trader, Sage.Accounting.PurchaseLedger.Supplier)
		Dim sup As SupplierDTO = DirectCast(dto, SupplierDTO)

		' All bank fields come from PrimaryBank, so any other bank records on the supplier are not
		' copied.
		sup.SortCode = sageSupplier.PrimaryBank.BankSortCode
		sup.AccountNumber = sageSupplier.PrimaryBank.BankAccountReference
		sup.AccountName = sageSupplier.PrimaryBank.BankAccountName
		sup.BankPaymentReference = sageSupplier.PrimaryBank.PaymentReference
		sup.IBAN = sageSupplier.PrimaryBank.IBANNumber
		sup.SwiftNumber = sageSupplier.PrimaryBank.BICNumber
		sup.RollNumber = sageSupplier.PrimaryBank.RollNumber
		sup.BACSReference = sageSupplier.PrimaryBank.BACSReference
		sup.AdditionalReference = sageSupplier.PrimaryBank.AdditionalReference
		sup.NonUKSortCode = sageSupplier.PrimaryBank.NonUKSortCode
		sup.FactorHouseName = sageSupplier.FactorHouse.Name
		sup.FactorHousePostCode = sageSupplier.FactorHouse.PostCode
		sup.FactorHouseTelephone = sageSupplier.FactorHouse.Telephone
		' Stores the payment group's description text, not the group itself.
		sup.PaymentGroup = sageSupplier.SupplierPaymentGroup.PaymentGroup.Description

	End Sub

	Protected Overrides Sub PopulateMemo(trader As Trader, dto As TraderDTO)
		Dim sageSupplier As Sage.Accounting.PurchaseLedger.Supplier = DirectCast(trader, Sage.Accounting.PurchaseLedger.Supplier)

		' With no memo collection, the DTO's memo fields are left as they were.
		If sageSupplier.Memos Is Nothing Then
			Return
		End If

		' Memos use the same ten-slot cap as attachments. For example, 12 memos fill Memo1 to
		' Memo10 from items 0 to 9, and 4 memos fill only Memo1 to Memo4.
		For i As Integer = 1 To If(sageSupplier.Memos.Count > 10, 10, sageSupplier.Memos.Count)
			Dim memonote As Sage.Accounting.Common.SYSMemoNote = sageSupplier.Memos(i - 1)

			' Only the Date part of DateStamp is kept for each memo, so the time of day is
			' dropped.
			Select Case i
				Case 1
					dto.Memo1.Text = memonote.Note
					dto.Memo1.LastUpdated = memonote.DateStamp.Date
				Case 2
					dto.Memo2.Text = memonote.Note
					dto.Memo2.LastUpdated = memonote.DateStamp.Date
				Case 3
					dto.Memo3.Text = memonote.Note
					dto.Memo3.LastUpdated = memonote.DateStamp.Date
				Case 4
					dto.Memo4.Text = memonote.Note
					dto.Memo4.LastUpdated = memonote.DateStamp.Date
				Case 5
					dto.Memo5.Text = memonote.Note
					dto.Memo5.LastUpdated = memonote.DateStamp.Date
				Case 6
					dto.Memo6.Text = memonote.Note
					dto.Memo6.LastUpdated = memonote.DateStamp.Date
				Case 7
					dto.Memo7.Text = memonote.Note
					dto.Memo7.LastUpdated = memonote.DateStamp.Date
				Case 8
					dto.Memo8.Text = memonote.Note
					dto.Memo8.LastUpdated = memonote.DateStamp.Date
				Case 9
					dto.Memo9.Text = memonote.Note
					dto.Memo9.LastUpdated = memonote.DateStamp.Date
				Case 10
					dto.Memo10.Text = memonote.Note
					dto.Memo10.LastUpdated = memonote.DateStamp.Date
				Case Else
			End Select

		Next
	End Sub

#End Region

#Region "Instance"

	''' <summary>
	''' Shared by all callers and created on the first read of GetInstance.
	''' </summary>
	Shared _instance As SupplierServerDAO

	''' <summary>
	''' The first read creates the DAO, and every later read returns that same object.
	''' </summary>
	Public Shared ReadOnly Property GetInstance As SupplierServerDAO
		Get
			If _instance Is Nothing Then
				_instance = New SupplierServerDAO
			End If
			Return _instance
		End Get
	End Property

#End Region

	Protected Overrides ReadOnly Property GetEntityClassName As String
		Get
			' Full type name of the Sage entity that this DAO reads.
			Return "Sage.Accounting.PurchaseLedger.Supplier"
		End Get
	End Property

	Public Overrides Function GetSageObjectForCode(code As String) As Object
		' Fetches the Sage supplier for code through SupplierFactory and hands it back typed as
		' Object.
		Return SupplierFactory.Factory.Fetch(code)
	End Function

	''' <summary>
	''' The new PersistentSupplier is used only to run Find. The query filters on
	''' SupplierAccountNumber, and the first match is cast to PersistentSupplier.
	''' </summary>
	Public Function FindPersistentSupplier(accountNo As String) As Sage.Accounting.PersistentSupplier
		Dim newSupplier As New Sage.Accounting.PersistentSupplier
		Dim sCQuery As New Sage.ObjectStore.Query
		sCQuery.Filters.Add(New Sage.ObjectStore.Filter("SupplierAccountNumber", accountNo))
		Return DirectCast(newSupplier.Find(sCQuery).First, Sage.Accounting.PersistentSupplier)
	End Function


End Class
End Namespace
