Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports Prilelia.Sage200.Finance.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Validation.Trader

Namespace Prilelia.Sage200.Customers.Server.Validation

#Region "Class CustomerNotOnHoldValidatorGroup"

    ''' <summary>
    ''' Swaps in customer validators, each resolved lazily from InstancesManager under a customer
    ''' key and cached in its field, for the trader group's not-on-hold validators, and extends the
    ''' group's validator list with four of them.
    ''' </summary>
    Public Class CustomerNotOnHoldValidatorGroup
        Inherits TraderNotOnHoldGroup

#Region "Fields"

        ''' <summary>
        ''' Each backing field stays Nothing until its property is first read, and later reads
        ''' return the cached instance without calling InstancesManager again.
        ''' </summary>
        Private _attachmentAndMemoValidator As IDTOValidator
        Private _companyValidator As IDTOValidator
        Private _contactValidator As IDTOValidator
        Private _creditTermsValidator As IDTOValidator
        Private _paymentValidator As IDTOValidator
        Private _tradingValidator As IDTOValidator
        Private _documentsValidator As IDTOValidator
        Private _spareDataValidator As IDTOValidator
        ''' <summary>
        ''' Caches the combined list, so every read of Validators after the first returns this same
        ''' list object, and changes made to it by callers persist.
        ''' </summary>
        Private _validators As List(Of IDTOValidator)

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property AttachmentAndMemoValidator() As IDTOValidator
            Get
                ' A Nothing result from Resolve leaves the field empty, so the next read of the
                ' property tries to resolve it again; the other getters behave the same way.
                If _attachmentAndMemoValidator Is Nothing Then
                    _attachmentAndMemoValidator = InstancesManager.Resolve(Of CustomerAttachmentAndMemoValidator)("CustomerAttachmentAndMemoValidator")
                End If

                Return _attachmentAndMemoValidator
            End Get
        End Property

        ''' <summary>
        ''' The shared trader CompanyValidator is resolved under the customer key registered by
        ''' CustomersServerAPI.
        ''' </summary>
        Public Overrides ReadOnly Property CompanyValidator() As IDTOValidator
            Get
                If _companyValidator Is Nothing Then
                    _companyValidator = InstancesManager.Resolve(Of Global.Prilelia.Sage200.Finance.Server.Validation.Trader.CompanyValidator)("CustomerCompanyValidator")
                End If

                Return _companyValidator
            End Get
        End Property

        ''' <summary>
        ''' The customer contact validator is also appended to the group list in Validators, so this
        ''' getter runs when that list is first built.
        ''' </summary>
        Public Overrides ReadOnly Property ContactValidator() As IDTOValidator
            Get
                If _contactValidator Is Nothing Then
                    _contactValidator = InstancesManager.Resolve(Of CustomerContactValidator)("CustomerContactValidator")
                End If

                Return _contactValidator
            End Get
        End Property

        ''' <summary>
        ''' Used only through the base group, because Validators below does not append it.
        ''' </summary>
        Public Overrides ReadOnly Property CreditTermsValidator() As IDTOValidator
            Get
                If _creditTermsValidator Is Nothing Then
                    _creditTermsValidator = InstancesManager.Resolve(Of CustomerCreditTermsValidator)("CustomerCreditTermsValidator")
                End If

                Return _creditTermsValidator
            End Get
        End Property

        ''' <summary>
        ''' The shared trader PaymentValidator is resolved by its customer-prefixed key.
        ''' </summary>
        Public Overrides ReadOnly Property PaymentValidator() As IDTOValidator
            Get
                If _paymentValidator Is Nothing Then
                    _paymentValidator = InstancesManager.Resolve(Of Global.Prilelia.Sage200.Finance.Server.Validation.Trader.PaymentValidator)("CustomerPaymentValidator")
                End If

                Return _paymentValidator
            End Get
        End Property

        ''' <summary>
        ''' Like CreditTermsValidator, this reaches the group only through the base group and is not
        ''' in the appended set.
        ''' </summary>
        Public Overrides ReadOnly Property TradingValidator() As IDTOValidator
            Get
                If _tradingValidator Is Nothing Then
                    _tradingValidator = InstancesManager.Resolve(Of CustomerTradingValidator)("CustomerTradingValidator")
                End If

                Return _tradingValidator
            End Get
        End Property

        ''' <summary>
        ''' This property is not an override, so the base group does not use it. It is included only
        ''' through Validators below.
        ''' </summary>
        Public ReadOnly Property DocumentsValidator() As IDTOValidator
            Get
                If _documentsValidator Is Nothing Then
                    _documentsValidator = InstancesManager.Resolve(Of DocumentsValidator)("DocumentsValidator")
                End If

                Return _documentsValidator
            End Get
        End Property

        ''' <summary>
        ''' Overrides the base spare-data validator and is also appended to Validators, where it
        ''' comes last.
        ''' </summary>
        Public Overrides ReadOnly Property SpareDataValidator() As IDTOValidator
            Get
                If _spareDataValidator Is Nothing Then
                    ' The generic SpareDataValidator for CustomerDTO is resolved under the key
                    ' "SpareDataValidator".
                    _spareDataValidator = InstancesManager.Resolve(Of SpareDataValidator(Of CustomerDTO))("SpareDataValidator")
                End If

                Return _spareDataValidator
            End Get
        End Property

        ''' <summary>
        ''' The four customer validators are appended after the base group's validators. They are
        ''' added only on the first build.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
            Get
                ' Reading the four properties here resolves any of them that have not been read
                ' yet, so building the list can trigger up to four Resolve calls.
                If _validators Is Nothing Then
                    ' AddRange adds to the list object the base property returns, not a copy of
                    ' it.
                    _validators = MyBase.Validators
                    ' Order is fixed: the base group's validators come first, then
                    ' DocumentsValidator, ContactValidator, AttachmentAndMemoValidator and
                    ' SpareDataValidator, in that sequence.
                    _validators.AddRange(New List(Of IDTOValidator) From {DocumentsValidator, ContactValidator,
                                         AttachmentAndMemoValidator, SpareDataValidator})
                End If
                Return _validators
            End Get
        End Property

#End Region

    End Class

#End Region

End Namespace
