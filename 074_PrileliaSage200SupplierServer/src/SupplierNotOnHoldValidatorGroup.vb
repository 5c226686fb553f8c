Imports Prilelia.Sage200.Finance.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Validation.Trader
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Supplier.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseLedger
Imports System.Collections.Generic
Imports Prilelia.API.Common.Validation

Namespace Prilelia.Sage200.Supplier.Server
    ''' <summary>
    ''' PURPOSE     : Validate the supplier not on hold
    ''' COMMENT     : Validate the supplier not on hold
	''' PARAMETERS	: Dto data
    ''' RETURNS     : IValidator
    ''' </summary>
    Public Class SupplierNotOnHoldValidatorGroup : Inherits TraderNotOnHoldGroup

    ''' <summary>
    ''' PURPOSE     : Bank required validator
    ''' COMMENT     : Bank required validator
    ''' PARAMETERS  : DtoValidator arguments
    ''' RETURNS     : IValidator
    ''' </summary>
        Public Property BankValidator() As IDTOValidator
            Get
                ' Unlike the other validators here, this one is settable. A value assigned before
                ' the first read replaces the resolved one. Assigning Nothing makes the next read
                ' resolve by name again.
                If _bankValidator Is Nothing Then
                    _bankValidator = InstancesManager.Resolve(Of Validation.BankValidator)("BankValidator")
                End If
                Return _bankValidator
            End Get
            Set
                _bankValidator = value
            End Set
        End Property

        Private _bankValidator As IDTOValidator


    ''' <summary>
    ''' PURPOSE     : Company required validator
    ''' COMMENT     : Company required validator
    ''' PARAMETERS  : DtoValidator arguments
    ''' RETURNS     : IValidator
    ''' </summary>
        Public Overrides ReadOnly Property CompanyValidator() As IDTOValidator
            Get
                ' Resolved under a supplier-specific registration name but typed as the shared
                ' trader CompanyValidator.
                If _companyValidator Is Nothing Then
                    _companyValidator = InstancesManager.Resolve(Of Finance.Server.Validation.Trader.CompanyValidator)("SupplierCompanyValidator")
                End If
                Return _companyValidator
            End Get
        End Property

        Private _companyValidator As IDTOValidator

    ''' <summary>
    ''' PURPOSE     : Supplier Contact required validator
    ''' COMMENT     : Supplier Contact required validator
    ''' PARAMETERS  : DtoValidator arguments
    ''' RETURNS     : IValidator
    ''' </summary>
        Public Overrides ReadOnly Property ContactValidator() As IDTOValidator
            Get
                If _contactValidator Is Nothing Then
                    _contactValidator = InstancesManager.Resolve(Of SupplierContactValidator)("SupplierContactValidator")
                End If
                Return _contactValidator
            End Get
        End Property

        Private _contactValidator As IDTOValidator


    ''' <summary>
    ''' PURPOSE     : Supplier Memo and Attachment required validator
    ''' COMMENT     : Supplier Memo and Attachment required validator
    ''' PARAMETERS  : DtoValidator arguments
    ''' RETURNS     : IValidator
    ''' </summary>
        Public Overrides ReadOnly Property AttachmentAndMemoValidator() As IDTOValidator
            Get
                If _attachmentAndMemoValidator Is Nothing Then
                    _attachmentAndMemoValidator = InstancesManager.Resolve(Of SupplierAttachmentAndMemoValidator)("SupplierAttachmentAndMemoValidator")
                End If
                Return _attachmentAndMemoValidator
            End Get
        End Property

        Private _attachmentAndMemoValidator As IDTOValidator


    ''' <summary>
    ''' PURPOSE     : Supplier Credit Terms required validator
    ''' COMMENT     : Supplier Credit Terms required validator
    ''' PARAMETERS  : DtoValidator arguments
    ''' RETURNS     : IValidator
    ''' </summary>
        Public Overrides ReadOnly Property CreditTermsValidator() As IDTOValidator
            Get
                If _creditTermsValidator Is Nothing Then
                    _creditTermsValidator = InstancesManager.Resolve(Of SupplierCreditTermsValidator)("SupplierCreditTermsValidator")
                End If
                Return _creditTermsValidator
            End Get
        End Property

        Private _creditTermsValidator As IDTOValidator


    ''' <summary>
    ''' PURPOSE     : Payment required validator
    ''' COMMENT     : Payment required validator
    ''' PARAMETERS  : DtoValidator arguments
    ''' RETURNS     : IValidator
    ''' </summary>
        Public Overrides ReadOnly Property PaymentValidator() As IDTOValidator
            Get
                If _paymentValidator Is Nothing Then
                    ' Registered as "SupplierPaymentValidator" and typed as the shared trader
                    ' PaymentValidator. Validators removes it and re-adds this same instance.
                    _paymentValidator = InstancesManager.Resolve(Of Finance.Server.Validation.Trader.PaymentValidator)("SupplierPaymentValidator")
                End If
                Return _paymentValidator
            End Get
        End Property

        Private _paymentValidator As IDTOValidator


    ''' <summary>
    ''' PURPOSE     : Supplier Trading required validator
    ''' COMMENT     : Supplier Trading required validator
    ''' PARAMETERS  : DtoValidator arguments
    ''' RETURNS     : IValidator
    ''' </summary>
        Public Overrides ReadOnly Property TradingValidator() As IDTOValidator
            Get
                If _tradingValidator Is Nothing Then
                    _tradingValidator = InstancesManager.Resolve(Of SupplierTradingValidator)("SupplierTradingValidator")
                End If
                Return _tradingValidator
            End Get
        End Property

        Private _tradingValidator As IDTOValidator


    ''' <summary>
    ''' PURPOSE     : Spare data required validator
    ''' COMMENT     : Spare data required validator
    ''' PARAMETERS  : DtoValidator arguments
    ''' RETURNS     : IValidator
    ''' </summary>
        Public Overrides ReadOnly Property SpareDataValidator() As IDTOValidator
            Get
                If _spareDataValidator Is Nothing Then
                    ' Spare data validation is specialised for SupplierDTO.
                    _spareDataValidator = InstancesManager.Resolve(Of Finance.Server.Validation.SpareDataValidator(Of SupplierDTO))("SpareDataValidator")
                End If
                Return _spareDataValidator
            End Get
        End Property

        Private _spareDataValidator As IDTOValidator


        Private _validators As List(Of IDTOValidator)

        Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
            Get
                ' Built on first read only. Setting BankValidator after that does not change the
                ' list.
                If _validators Is Nothing Then
                    ' The list returned by the base group is modified in place, not copied here.
                    _validators = MyBase.Validators
                    'Add all required validator
                    _validators.Remove(PaymentValidator)
                    ' Payment is taken out and added back after BankValidator, so bank checks come
                    ' before payment checks. Remove only drops an entry that equals this
                    ' PaymentValidator instance.
                    _validators.AddRange(New IDTOValidator() {BankValidator, PaymentValidator, ContactValidator, AttachmentAndMemoValidator, SpareDataValidator})
                End If
                Return _validators
            End Get
        End Property

    End Class
End Namespace
