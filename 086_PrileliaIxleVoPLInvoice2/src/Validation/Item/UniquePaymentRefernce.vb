' Makes sure an invoice's item number is not repeated for the same supplier, and, when extended
' payment references are in use, its payment reference too. Each value is first compared with the
' other invoices in the same batch that share the account; OurID tells them apart. Unless the
' batch calculates VAT or inserts new records, it is then checked against stored items through
' PLItemExtDAO. All failures are gathered into one message, whose text comes from the last
' duplicate found.
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item


Namespace Validation.Item

	''' <summary>
	''' Validates the item so that the payment ref is unique
	''' </summary>    
	<Serializable()> _
	Public Class UniquePaymentRefernce
		Inherits SEDTOValidatorNew(Of PLInvoiceDTO)

		Private _PLItemExtDAO As IPLItemExtDAO
		Private _UseItemNo As Boolean

		Public Property PLItemExtDAO As IPLItemExtDAO
			Get
				Return _PLItemExtDAO
			End Get
			Set(value As IPLItemExtDAO)
				_PLItemExtDAO = value
			End Set
		End Property

		''' <summary>
		''' Overridden to report this validator as critical to the base framework.
		''' </summary>
		Public Overrides ReadOnly Property IsCritical As Boolean
			Get
				Return True
			End Get
		End Property

		Private Property UseItemNo As Boolean
			Get
				Return _UseItemNo
			End Get
			Set(value As Boolean)
				_UseItemNo = value
			End Set
		End Property

		Protected Overrides Function InternalValidate(plInvoice As PLInvoiceDTO) As Boolean
			Dim result As Boolean = True
			Dim errorMessage As String = String.Empty

			Dim itemNo As String = plInvoice.ItemNo
			' The item-number check is skipped when UsePayRef is True, that is, when the payment
			' reference is blank and extended payment references are enabled.
			If Not String.IsNullOrWhiteSpace(plInvoice.ItemNo) AndAlso Not Me.UsePayRef(plInvoice) Then

				For Each plInvoiceItem As PLInvoiceDTO In plInvoice.PLInvoiceBatchDTO.PLInvoiceList

					Dim plInvoiceItemNo As String
					plInvoiceItemNo = plInvoiceItem.ItemNo

					' Matching OurID skips the invoice itself. Two invoices with account S1 and
					' item number INV1 but different OurIDs each fail.
					If Not (plInvoiceItem.OurID = plInvoice.OurID) Then
						If plInvoiceItem.Account = plInvoice.Account Then
							If plInvoiceItemNo = plInvoice.ItemNo Then
								errorMessage = "Item No. " & plInvoice.ItemNo & " already exists for this Supplier " & plInvoice.Account & " on this batch."
								result = False
							End If
						End If
					End If
				Next

				'Check against the pl Extension table
				If Not plInvoice.Batch.CalculateVAT AndAlso plInvoice.Batch.RecordExistsAction <> RecordExistsAction.InsertNew Then
					' This is the same stored-item lookup as the payment-reference check below,
					' but with True as the third argument.
					If Me.PLItemExtDAO.SupplierItemExist(plInvoice.Account, plInvoice.ItemNo, True) Then
						errorMessage = "Item No. " & plInvoice.ItemNo & " exists for the Supplier " & plInvoice.Account
						result = False
					End If
				End If
			End If

			' From here itemNo holds the payment reference, not the item number.
			itemNo = plInvoice.InvoiceExtra.PaymentReference

			'Check for items in the same batch
			'Do not bother checking other batches if the batch already has an existing duplicate payref/itemno
			'As it is already in error
			If DA0904Functionality.UseUniqueExtendedPaymentReference(Me.ProjectConfig, Me.SageConfig) AndAlso _
			  Not String.IsNullOrWhiteSpace(itemNo) Then

				For Each plInvoiceItem As PLInvoiceDTO In plInvoice.PLInvoiceBatchDTO.PLInvoiceList

					Dim plInvoiceItemNo As String
					plInvoiceItemNo = plInvoiceItem.InvoiceExtra.PaymentReference

					'Avoid empty itemNo, this validation is done in the Payment reference validation
					If Not String.IsNullOrWhiteSpace(plInvoiceItemNo) Then

						If Not (plInvoiceItem.OurID = plInvoice.OurID) Then
							If plInvoiceItem.Account = plInvoice.Account Then
								If plInvoiceItemNo = itemNo Then
									errorMessage = "Extended Item No." & plInvoiceItemNo & " already exists for this Supplier " & plInvoice.Account & " on this batch."
									result = False
								End If
							End If
						End If
					End If
				Next

				'Check against the pl Extension table
				If Not plInvoice.Batch.CalculateVAT AndAlso plInvoice.Batch.RecordExistsAction <> RecordExistsAction.InsertNew Then
					' Skipped under the same batch conditions as the item-number lookup above, and
					' passes False as the third argument.
					If Me.PLItemExtDAO.SupplierItemExist(plInvoice.Account, itemNo, False) Then
						errorMessage = "Extended Item No." & itemNo & " exists for the Supplier " & plInvoice.Account
						result = False
					End If
				End If
			End If


			' errorMessage holds only the last duplicate text found, because each failure
			' overwrites it and both checks share one message.
			If Not result Then
				Me.AddMessage("UniquePaymentReferenceException", errorMessage)
				result = False
			End If
			Return result
		End Function

		Private Function GetPaymentReference(plinvoice As PLInvoiceDTO) As String
			If Me.UsePayRef(plinvoice) Then
				Me.UseItemNo = True
				Return plinvoice.ItemNo
			Else
				Me.UseItemNo = False
				Return plinvoice.InvoiceExtra.PaymentReference
			End If
		End Function

		''' <summary>
		''' True when the invoice has no payment reference but the extended unique reference option,
		''' decided by DA0904Functionality from both configs, is on.
		''' </summary>
		Private Function UsePayRef(plinvoice As PLInvoiceDTO) As Boolean
			Return String.IsNullOrWhiteSpace(plinvoice.InvoiceExtra.PaymentReference) AndAlso _
					DA0904Functionality.UseUniqueExtendedPaymentReference(Me.ProjectConfig, Me.SageConfig)
		End Function

	End Class


End Namespace
