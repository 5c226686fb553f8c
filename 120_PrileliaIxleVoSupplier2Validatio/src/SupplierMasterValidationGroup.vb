' Gathers the full set of supplier master validators for MasterDTOValidatorGroup. Each validator
' is an injected IDTOValidator property, and the three overrides sort them into three roles:
' pre-validators, the master-record existence check, and the main list. Each of the 27 properties
' appears in exactly one role. Every getter builds a new list on each read, so a property left
' unset shows up as Nothing in that list instead of being dropped.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common.Validation
Imports System.ServiceModel

Public Class SupplierMasterValidationGroup
    Inherits MasterDTOValidatorGroup

    ''' <summary>
    ''' Nothing in this class assigns these properties, so the caller must supply them all.
    ''' </summary>
    Public Property AccountPropertyLengthValidator As IDTOValidator
    Public Property BalanceBroughtForwardAllowedValidator As IDTOValidator
    Public Property SupplierCodeValidator As IDTOValidator
    Public Property BlankAccountNameValidator As IDTOValidator
    Public Property AnalysisCodeAValidator As IDTOValidator
    Public Property AnalysisCodeBValidator As IDTOValidator
    Public Property AnalysisCodeCValidator As IDTOValidator
    Public Property AnalysisCodeDValidator As IDTOValidator
    Public Property AnalysisCodeEValidator As IDTOValidator
    Public Property AnalysisCodeFValidator As IDTOValidator
    Public Property CurrencyValidator As IDTOValidator
    Public Property PaymentReferenceValidator As IDTOValidator
    Public Property PaymentIndicatorValidator As IDTOValidator
    Public Property PaymentTypeValidator As IDTOValidator
    Public Property VatTypeValidator As IDTOValidator
    Public Property VATRegistersValidator As IDTOValidator
    Public Property EDISupplierValidator As IDTOValidator
    Public Property BalanceBroughtForwardValidator As IDTOValidator
    Public Property TransactionEmailValidator As IDTOValidator
    Public Property DeliveryTermsValidator As IDTOValidator
    Public Property NatureOfTransactionValidator As IDTOValidator
    Public Property ModeOfTransportValidator As IDTOValidator
    Public Property SettlementDiscountCategoryValidator As IDTOValidator
    Public Property RetentionCodeValidator As IDTOValidator
    Public Property PaymentCategoryValidator As IDTOValidator
    Public Property NotesSplitValidator As IDTOValidator
    Public Property NotesPreValidator As IDTOValidator

    ''' <summary>
    ''' The order of this list is the order in which the entries reach the base class.
    ''' SupplierCodeValidator, AccountPropertyLengthValidator and NotesPreValidator are absent
    ''' because the other overrides return them. A new validator property must be added here or to
    ''' one of those overrides, or it is never used.
    ''' </summary>
    Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
        Get
            Return New List(Of IDTOValidator) From {Me.BalanceBroughtForwardAllowedValidator, BlankAccountNameValidator, Me.CurrencyValidator, Me.PaymentReferenceValidator, Me.AnalysisCodeAValidator,
                                                    AnalysisCodeBValidator, AnalysisCodeCValidator, Me.AnalysisCodeDValidator, Me.AnalysisCodeEValidator, AnalysisCodeFValidator,
                                                    Me.PaymentIndicatorValidator, Me.PaymentTypeValidator, VatTypeValidator,
                                                    Me.VATRegistersValidator, EDISupplierValidator,
                            Me.BalanceBroughtForwardValidator, TransactionEmailValidator, DeliveryTermsValidator,
                            NatureOfTransactionValidator, ModeOfTransportValidator, SettlementDiscountCategoryValidator, Me.RetentionCodeValidator, Me.PaymentCategoryValidator, NotesSplitValidator}
        End Get
    End Property

    ''' <summary>
    ''' SupplierCodeValidator fills this role; on a successful existence check it also fills in a
    ''' default PaymentType.
    ''' </summary>
    Protected Overrides ReadOnly Property MasterRecordExistsValidator As IDTOValidator
        Get
            Return Me.SupplierCodeValidator
        End Get
    End Property

    ''' <summary>
    ''' Only the property-length and notes pre-checks are returned here, as a new two-item list.
    ''' </summary>
    Protected Overrides ReadOnly Property PreValidators As List(Of IDTOValidator)
        Get
            Return New List(Of IDTOValidator) From {AccountPropertyLengthValidator, NotesPreValidator}
        End Get
    End Property
End Class
