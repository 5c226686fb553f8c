Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.API.Common.Validation

Namespace Validation.Item
    ''' <summary>
    ''' Holds the validators for one SL invoice DTO, each in its own settable property. Validators
    ''' returns them as one ordered list. Nothing in this class assigns the properties, so any
    ''' property left unset is Nothing.
    ''' </summary>
    Public Class SLInvoiceValidatorGroup
        Inherits DTOValidatorGroup

#Region " Validators "

        ''' <summary>
        ''' Backing field for the first entry in the list that Validators builds. The validator
        ''' stored here runs before every item, VAT, date, customer, account and total entry.
        ''' </summary>
        Private _PreDetailValidation As IDTOValidator
        ''' <summary>
        ''' The setter stores the reference as given and does not check for Nothing. Assigning
        ''' Nothing puts a Nothing at position one of the built list.
        ''' </summary>
        Property PreDetailValidation() As IDTOValidator
            Get
                ' Validators calls this getter each time it builds its array, so the list holds
                ' whatever reference is stored at that moment.
                Return _PreDetailValidation
            End Get
            Set(ByVal value As IDTOValidator)
                _PreDetailValidation = value
            End Set
        End Property

        ''' <summary>
        ''' Second entry. It runs right after PreDetailValidation and before
        ''' StripZeroLinesValidatorNew.
        ''' </summary>
        Private _ItemNoMissingValidatorNew As IDTOValidator
        ''' <summary>
        ''' This property has no access modifier, so it is Public, like every property in this
        ''' class. Any code holding the group can replace this validator.
        ''' </summary>
        Property ItemNoMissingValidatorNew() As IDTOValidator
            Get
                Return _ItemNoMissingValidatorNew
            End Get
            Set(value As IDTOValidator)
                _ItemNoMissingValidatorNew = value
            End Set
        End Property

        ''' <summary>
        ''' Third entry. It sits ahead of ItemPropertyValidatorNew and LinesMandatoryValidatorNew,
        ''' which is tenth. If it removes or changes lines on the DTO, those later entries see the
        ''' DTO as it leaves them.
        ''' </summary>
        Private _StripZeroLinesValidatorNew As IDTOValidator
        Property StripZeroLinesValidatorNew() As IDTOValidator
            Get
                Return _StripZeroLinesValidatorNew
            End Get
            Set(value As IDTOValidator)
                _StripZeroLinesValidatorNew = value
            End Set
        End Property

        ''' <summary>
        ''' Fourth entry. It is the last of the item entries before the two batch checks at
        ''' positions five and six.
        ''' </summary>
        Private _ItemPropertyValidatorNew As IDTOValidator
        Property ItemPropertyValidatorNew() As IDTOValidator
            Get
                Return _ItemPropertyValidatorNew
            End Get
            Set(value As IDTOValidator)
                _ItemPropertyValidatorNew = value
            End Set
        End Property

        Private _ItemExistsInOtherBatchNew As IDTOValidator
        ''' <summary>
        ''' Listed after ItemNoMissingValidatorNew, StripZeroLinesValidatorNew and
        ''' ItemPropertyValidatorNew, and just before ItemExistsOnAppendToBatchNew.
        ''' </summary>
        Property ItemExistsInOtherBatchNew() As IDTOValidator
            Get
                Return _ItemExistsInOtherBatchNew
            End Get
            Set(value As IDTOValidator)
                _ItemExistsInOtherBatchNew = value
            End Set
        End Property

        ''' <summary>
        ''' Sixth entry. It closes the item and batch group, and SetVATMethodNew follows it as the
        ''' seventh entry.
        ''' </summary>
        Private _ItemExistsOnAppendToBatchNew As IDTOValidator
        Property ItemExistsOnAppendToBatchNew() As IDTOValidator
            Get
                Return _ItemExistsOnAppendToBatchNew
            End Get
            Set(value As IDTOValidator)
                _ItemExistsOnAppendToBatchNew = value
            End Set
        End Property

        Private _SetVATMethodNew As IDTOValidator
        ''' <summary>
        ''' Listed ahead of ClearVATLinesNew and ClearVATAmountsNew. Keep it ahead of them if the
        ''' list is reordered.
        ''' </summary>
        Property SetVATMethodNew() As IDTOValidator
            Get
                Return _SetVATMethodNew
            End Get
            Set(value As IDTOValidator)
                _SetVATMethodNew = value
            End Set
        End Property

        ''' <summary>
        ''' Eighth entry. It comes directly after SetVATMethodNew and before ClearVATAmountsNew, so
        ''' the two clearing entries always run lines first, then amounts.
        ''' </summary>
        Private _ClearVATLinesNew As IDTOValidator
        Property ClearVATLinesNew() As IDTOValidator
            Get
                Return _ClearVATLinesNew
            End Get
            Set(value As IDTOValidator)
                _ClearVATLinesNew = value
            End Set
        End Property

        ''' <summary>
        ''' Ninth entry and the last of the three VAT entries. LinesMandatoryValidatorNew comes
        ''' right after it.
        ''' </summary>
        Private _ClearVATAmountsNew As IDTOValidator
        Property ClearVATAmountsNew() As IDTOValidator
            Get
                Return _ClearVATAmountsNew
            End Get
            Set(value As IDTOValidator)
                _ClearVATAmountsNew = value
            End Set
        End Property

        ''' <summary>
        ''' Tenth entry. It is placed after the strip, item, batch and VAT entries, so it judges the
        ''' lines as those entries leave the DTO rather than as the DTO arrived.
        ''' </summary>
        Private _LinesMandatoryValidatorNew As IDTOValidator
        Property LinesMandatoryValidatorNew() As IDTOValidator
            Get
                Return _LinesMandatoryValidatorNew
            End Get
            Set(value As IDTOValidator)
                _LinesMandatoryValidatorNew = value
            End Set
        End Property

        ''' <summary>
        ''' Eleventh entry. It is the last check ahead of ValidCustomer, which is twelfth.
        ''' </summary>
        Private _EffectiveDateValidatorNew As IDTOValidator
        Property EffectiveDateValidatorNew() As IDTOValidator
            Get
                Return _EffectiveDateValidatorNew
            End Get
            Set(value As IDTOValidator)
                _EffectiveDateValidatorNew = value
            End Set
        End Property

        Private _ValidCustomer As IDTOValidator
        ''' <summary>
        ''' Listed after the line and date checks and before SetDefaultValues,
        ''' ControlAccountValidator and AccountBaseCurrencyNew.
        ''' </summary>
        Property ValidCustomer() As IDTOValidator
            Get
                Return _ValidCustomer
            End Get
            Set(ByVal value As IDTOValidator)
                _ValidCustomer = value
            End Set
        End Property

        ''' <summary>
        ''' Thirteenth entry, directly after ValidCustomer. Entries from ControlAccountValidator
        ''' onward see any values it writes into the DTO. Entries one to twelve do not see them.
        ''' </summary>
        Private _SetDefaultValues As IDTOValidator
        Property SetDefaultValues() As IDTOValidator
            Get
                Return _SetDefaultValues
            End Get
            Set(ByVal value As IDTOValidator)
                _SetDefaultValues = value
            End Set
        End Property

        ''' <summary>
        ''' Fourteenth entry, between SetDefaultValues and AccountBaseCurrencyNew. Moving it ahead
        ''' of SetDefaultValues would change which DTO state it reads.
        ''' </summary>
        Private _ControlAccountValidator As IDTOValidator
        Property ControlAccountValidator() As IDTOValidator
            Get
                Return _ControlAccountValidator
            End Get
            Set(ByVal value As IDTOValidator)
                _ControlAccountValidator = value
            End Set
        End Property

        ''' <summary>
        ''' Fifteenth entry. It follows ControlAccountValidator and comes before DueDateValidator.
        ''' </summary>
        Private _AccountBaseCurrencyNew As IDTOValidator
        Property AccountBaseCurrencyNew() As IDTOValidator
            Get
                Return _AccountBaseCurrencyNew
            End Get
            Set(value As IDTOValidator)
                _AccountBaseCurrencyNew = value
            End Set
        End Property

        ''' <summary>
        ''' Sixteenth entry. It runs three places after SetDefaultValues, so if defaulting fills in
        ''' header fields, this entry sees them already set.
        ''' </summary>
        Private _DueDateValidator As IDTOValidator
        Property DueDateValidator() As IDTOValidator
            Get
                Return _DueDateValidator
            End Get
            Set(ByVal value As IDTOValidator)
                _DueDateValidator = value
            End Set
        End Property

        ''' <summary>
        ''' Seventeenth entry, between DueDateValidator and SettlementDiscountDatesValidatorNew.
        ''' Like the other properties, it adds a Nothing entry to the list if it is never assigned.
        ''' </summary>
        Private _InvoiceHeaderDA1161ExtValidator As IDTOValidator
        Property InvoiceHeaderDA1161ExtValidator() As IDTOValidator
            Get
                Return _InvoiceHeaderDA1161ExtValidator
            End Get
            Set(ByVal value As IDTOValidator)
                _InvoiceHeaderDA1161ExtValidator = value
            End Set
        End Property

        ''' <summary>
        ''' Eighteenth entry. It comes after both DueDateValidator and the seventeenth entry, so it
        ''' reads any dates those earlier entries leave on the DTO.
        ''' </summary>
        Private _SettlementDiscountDatesValidatorNew As IDTOValidator
        Property SettlementDiscountDatesValidatorNew() As IDTOValidator
            Get
                Return _SettlementDiscountDatesValidatorNew
            End Get
            Set(value As IDTOValidator)
                _SettlementDiscountDatesValidatorNew = value
            End Set
        End Property

        ''' <summary>
        ''' Nineteenth of the twenty entries, next to last. Only CheckTotalSign runs after it.
        ''' </summary>
        Private _FinanceVATRegisterValidatorNew As IDTOValidator
        Property FinanceVATRegisterValidatorNew() As IDTOValidator
            Get
                Return _FinanceVATRegisterValidatorNew
            End Get
            Set(value As IDTOValidator)
                _FinanceVATRegisterValidatorNew = value
            End Set
        End Property

        Private _UserTotalsNew As IDTOValidator
        Property UserTotalsNew() As IDTOValidator
            Get
                Return _UserTotalsNew
            End Get
            Set(value As IDTOValidator)
                _UserTotalsNew = value
            End Set
        End Property

        Private _CheckTotalSign As IDTOValidator
        ''' <summary>
        ''' CheckTotalSign is the last entry in the list, so it runs after
        ''' FinanceVATRegisterValidatorNew.
        ''' </summary>
        Property CheckTotalSign() As IDTOValidator
            Get
                Return _CheckTotalSign
            End Get
            Set(value As IDTOValidator)
                _CheckTotalSign = value
            End Set
        End Property

        Private _TotalLinesValidatorNew As IDTOValidator
        Property TotalLinesValidatorNew() As IDTOValidator
            Get
                Return _TotalLinesValidatorNew
            End Get
            Set(value As IDTOValidator)
                _TotalLinesValidatorNew = value
            End Set
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' The base group gets its validators from this list, and the list is rebuilt each time it
        ''' is read. Changing the returned list does not affect the group, but reassigning a
        ''' property does affect the next read.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators() As System.Collections.Generic.List(Of API.Common.Validation.IDTOValidator)
            Get
                ' The entries appear in the order written here. An unset property adds a Nothing
                ' entry and is not filtered out here. When an earlier entry changes the DTO,
                ' moving it changes what the later entries see.
                Return New IDTOValidator() {PreDetailValidation _
                                            , ItemNoMissingValidatorNew _
                                            , StripZeroLinesValidatorNew _
                                            , ItemPropertyValidatorNew _
                                            , ItemExistsInOtherBatchNew _
                                            , ItemExistsOnAppendToBatchNew _
                                            , SetVATMethodNew _
                                            , ClearVATLinesNew _
                                            , ClearVATAmountsNew _
                                            , LinesMandatoryValidatorNew _
                                            , EffectiveDateValidatorNew _
                                            , ValidCustomer _
                                            , SetDefaultValues _
                                            , ControlAccountValidator _
                                            , AccountBaseCurrencyNew _
                                            , DueDateValidator _
                                            , InvoiceHeaderDA1161ExtValidator _
                                            , SettlementDiscountDatesValidatorNew _
                                            , FinanceVATRegisterValidatorNew _
                                            , CheckTotalSign}.ToList
            End Get
        End Property

#End Region

    End Class
End Namespace
