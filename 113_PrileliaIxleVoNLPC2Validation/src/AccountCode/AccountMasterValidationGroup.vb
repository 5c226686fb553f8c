' Gathers the account-code validators into one group for MasterDTOValidatorGroup to run. Each
' validator is a settable IDTOValidator property. The group hands over the existence check
' separately through MasterRecordExistsValidator and the field checks through Validators, in a
' fixed order. AccountCodeExistsValidator is the only property kept out of that ordered list.
Imports System.Collections.Generic
Imports Prilelia.API.Framework
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Validation.Account


Namespace AccountCode
    Public Class AccountMasterValidationGroup : Inherits MasterDTOValidatorGroup
        Public Property AccountCodeExistsValidator As IDTOValidator
        Public Property AccountDTOPropertyValidator As IDTOValidator
        Public Property ACAccountCodeValidator As IDTOValidator
        Public Property ACAccountTypeValidator As IDTOValidator
        Public Property ACReValueValidator As IDTOValidator
        Public Property ACCreateFlagValidator As IDTOValidator
        Public Property ACCreditDebitIndicatorValidator As IDTOValidator
        Public Property ACDirectPostingValidator As IDTOValidator
        Public Property ACSetDefaultValues As IDTOValidator
        Public Property ACArchivePeriodValidator As IDTOValidator
        Public Property ACCurrencyValidator As IDTOValidator
        Public Property ACCurrencyNoCostCentreValidator As IDTOValidator

        ''' <summary>
        ''' Gives the base class the existence check on its own, apart from the field validators
        ''' listed in Validators.
        ''' </summary>
        Protected Overrides ReadOnly Property MasterRecordExistsValidator As IDTOValidator
            Get
                Return AccountCodeExistsValidator
            End Get
        End Property

        ''' <summary>
        ''' Builds a new list on every read, so a property changed after construction shows up the
        ''' next time the list is fetched. The entries appear in the order written here, with
        ''' AccountDTOPropertyValidator first and ACCurrencyNoCostCentreValidator last.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                Return New List(Of IDTOValidator)(
                    New IDTOValidator() {
                    AccountDTOPropertyValidator,
                    ACAccountCodeValidator,
                    ACAccountTypeValidator,
                    ACReValueValidator,
                    ACCreateFlagValidator,
                    ACCreditDebitIndicatorValidator,
                    ACDirectPostingValidator,
                    ACSetDefaultValues,
                    ACArchivePeriodValidator,
                    ACCurrencyValidator,
                    ACCurrencyNoCostCentreValidator
                 }
                )
            End Get
        End Property
    End Class
End Namespace
