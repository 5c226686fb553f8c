' Gathers the customer-record validators into one group for its base validator-group class. Each
' validator comes in through a public property that whoever builds the group must set, since
' nothing here assigns them. Three overrides hand these validators to the base class in three
' roles: a short list of pre-validators, one validator for the master-record-exists check, and a
' long list of the remaining field checks. How and when the base class uses each role is decided
' there, not here.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.API.Common.Validation

Public Class CustomerMasterValidationGroup
	Inherits MasterDTOValidatorGroup

	#Region " Properties "

	''' <summary>
	''' Every validator property is a plain slot. Any property left unset stays Nothing and is
	''' passed to the base class that way.
	''' </summary>
	Public Property BlankAccountNameValidator As IDTOValidator
	''' <summary>
	''' Listed only in PreValidators, not in the main Validators list.
	''' </summary>
	Public Property AccountPropertyLengthValidator As IDTOValidator
	Public Property BalanceBroughtForwardAllowedValidator As IDTOValidator
	''' <summary>
	''' Not in the Validators list. The base class receives it only through
	''' MasterRecordExistsValidator.
	''' </summary>
	Public Property CustomerCodeValidator As IDTOValidator
	Public Property CurrencyValidator As IDTOValidator
	Public Property AlternateCurrencyValidator As IDTOValidator
 
	Public Property CreditCategoryValidator As IDTOValidator
	Public Property DespatchHeldValidator As IDTOValidator
	Public Property LanguageValidator As IDTOValidator

	Public Property SettlementDiscountCategoryValidator As IDTOValidator

	Public Property CarrierValidator As IDTOValidator
	Public Property DeliveryMethodValidator As IDTOValidator
	Public Property PriceListValidator As IDTOValidator
	Public Property SpecialPriceListValidator As IDTOValidator
	Public Property VatTypeValidator As IDTOValidator

	Public Property AnalysisCodeAValidator As IDTOValidator
	Public Property AnalysisCodeBValidator As IDTOValidator
	Public Property AnalysisCodeCValidator As IDTOValidator
	Public Property AnalysisCodeDValidator As IDTOValidator
	Public Property AnalysisCodeEValidator As IDTOValidator
	Public Property AnalysisCodeFValidator As IDTOValidator

	Public Property InvoiceReferenceValidator As IDTOValidator
	Public Property StatementReferenceValidator As IDTOValidator
	Public Property GroupReferenceValidator As IDTOValidator
	Public Property DirectDebitPaymentValidator As IDTOValidator
	Public Property ConsolidateInvoiceMethodValidator As IDTOValidator

	Public Property ProduceInvoiceValidator As IDTOValidator
	Public Property CommentOnlyInvoicesValidator As IDTOValidator
	Public Property ReminderLettersValidator As IDTOValidator
	Public Property ProduceStatementsValidator As IDTOValidator

	Public Property TransactionEmailCustomerValidator As IDTOValidator
	Public Property BalanceBroughtForwardValidator As IDTOValidator
	Public Property ShippingNoteRequiredValidator As IDTOValidator
	Public Property PayerReferenceValidator As IDTOValidator

	Public Property ResponsibilityValidator As IDTOValidator
	Public Property DeliveryReasonValidator As IDTOValidator
	Public Property PartialReleaseOrderValidator As IDTOValidator

	Public Property ArrivalStateValidator As IDTOValidator
	Public Property DeliveryTermsValidator As IDTOValidator
	Public Property NatureOfTransactionValidator As IDTOValidator
	Public Property ModeOfTransportValidator As IDTOValidator

	Public Property EDICustomerValidator As IDTOValidator
	Public Property ShipperCode1Validator As IDTOValidator
	Public Property ShipperCode2Validator As IDTOValidator
	Public Property ShipperCode3Validator As IDTOValidator
	Public Property CreditControllerValidator As IDTOValidator

	#End Region

	''' <summary>
	''' Builds a new list from the current property values on every read, so later property
	''' assignments are reflected. The order here differs from the declaration order, with
	''' BalanceBroughtForwardAllowedValidator first and NotesSplitValidator last. An unset property
	''' adds a Nothing entry at its position.
	''' </summary>
	Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
		Get
			Return {
				BalanceBroughtForwardAllowedValidator ,
				BlankAccountNameValidator ,
				CurrencyValidator ,
				CreditCategoryValidator ,
				DespatchHeldValidator ,
				LanguageValidator ,
				AlternateCurrencyValidator ,
				SettlementDiscountCategoryValidator ,
				CarrierValidator ,
				DeliveryMethodValidator ,
				PriceListValidator ,
				SpecialPriceListValidator ,
				VatTypeValidator ,
				AnalysisCodeAValidator ,
				AnalysisCodeBValidator ,
				AnalysisCodeCValidator ,
				AnalysisCodeDValidator ,
				AnalysisCodeEValidator ,
				AnalysisCodeFValidator ,
				InvoiceReferenceValidator ,
				StatementReferenceValidator ,
				GroupReferenceValidator ,
				DirectDebitPaymentValidator ,
				ConsolidateInvoiceMethodValidator ,
				ProduceInvoiceValidator ,
				CommentOnlyInvoicesValidator ,
				ReminderLettersValidator ,
				ProduceStatementsValidator ,
				TransactionEmailCustomerValidator ,
				BalanceBroughtForwardValidator ,
				ShippingNoteRequiredValidator ,
				PayerReferenceValidator ,
				ResponsibilityValidator ,
				DeliveryReasonValidator ,
				PartialReleaseOrderValidator ,
				ArrivalStateValidator ,
				DeliveryTermsValidator ,
				NatureOfTransactionValidator ,
				ModeOfTransportValidator ,
				EDICustomerValidator ,
				ShipperCode1Validator ,
				ShipperCode2Validator ,
				ShipperCode3Validator ,
				CreditControllerValidator ,
				NotesSplitValidator
			}.ToList
		End Get
	End Property

	''' <summary>
	''' Routes the customer-code check into the base class's separate master-record-exists role,
	''' apart from the field checks.
	''' </summary>
	Protected Overrides ReadOnly Property MasterRecordExistsValidator As IDTOValidator
		Get
			Return CustomerCodeValidator
		End Get
	End Property

	''' <summary>
	''' Holds only the account property length check and the notes pre-check. Like Validators, it is
	''' rebuilt on each read.
	''' </summary>
	Protected Overrides ReadOnly Property PreValidators As List(Of IDTOValidator)
		Get
			Return {
			AccountPropertyLengthValidator ,
			NotesPreValidator
			}.ToList
		End Get
	End Property

	''' <summary>
	''' Declared after the overrides, but they are filled the same way. NotesSplitValidator ends the
	''' Validators list and NotesPreValidator ends PreValidators.
	''' </summary>
	Public Property NotesSplitValidator As IDTOValidator
	Public Property NotesPreValidator As IDTOValidator


End Class
