Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

''' <summary>
''' Settings are held as properties such as UseNonRecoverableVAT, UseEnteredVAT and
''' ModuleLedger, so an instance carries state across calls.
''' </summary>
Public Interface IVATAllocationService

    'Assign most recent VAT details for the given VAT code to this transitem
    Sub PopulateVATData(ByVal financialTransDetail As IFinancialTransDetail)
    ''' <summary>
    ''' Equivalent of SL &amp; PL's UseNonRecVAT property
    ''' </summary>
    Property UseNonRecoverableVAT As Boolean
    ''' <summary>
    ''' Set the module ledger. Used when updating transtk
    ''' </summary>
    Property ModuleLedger As ModuleLedgerEnum
    ''' <summary>
    ''' Controls the use of EnteredVAT
    ''' </summary>
    ''' <remarks>Was in PL's FinancialTransItems only</remarks>
    Property UseEnteredVAT As Boolean
    ''' <summary>
    ''' If non-recoverable, will always be allowed on item and header
    ''' </summary>
    Property AllowTotalForNonRecov As Boolean

    ''' <summary>
    ''' This is FinancialTransItems method from PL with one modification: VATList.ApportionVATCodeTotals(CurrTotalVAT) 
    ''' is now called from here, not from the other ApportionVATCodeTotals.
    ''' </summary>
    Sub ApportionVATCodeTotals(ByVal transItem As IFinancialTransItem, ByVal currTotalVAT As Double)
    'Apportion values + VAT back to VATList and merge to >1 per code.
    Sub ApportionVATCodeTotals(ByVal transItem As IFinancialTransItem)


    ''' <summary>
    ''' RoundVATItem returns nothing, so any rounding must be written back into the VATItemDTO
    ''' passed in.
    ''' </summary>
    Sub RoundVATItem(ByVal vatItem As VATItemDTO)


    ''' <summary>
    ''' Also a Sub, so the rounded non-recoverable currency VAT can only land on vatItem itself.
    ''' </summary>
    Sub RoundCurrNonRecVAT(ByVal vatItem As VATItemDTO)
    ''' <summary>
    ''' Returns nothing, so its results can only land on transItem or on this service's own
    ''' state.
    ''' </summary>
    Sub CalcNonRecVATByCode(ByVal transItem As IFinancialTransItem)

    'Conversion for Currency to Accounts base currency
    Property AccountBaseCurrConv As CurrencyConvDTO
    ''' <summary>
    ''' A settable flag that is kept with the other allocation settings on the instance.
    ''' </summary>
    Property AllocateToZeroRated As Boolean

    ''' <summary>
    ''' This is the source of truth for total value and is what needs to be updated by update on 
    ''' vatItems + value in financialTransItem
    ''' </summary>
    ''' <remarks>From the setAnItem code in the PL VATAllocationService.TransItem</remarks>
    Sub PopulateVATDetailsFromVATLines(ByVal financialTransItem As IFinancialTransItem)
    Property VATCodeDAO As Data.CE.IVATCodeDAO
    Property CERRuleDAO As Data.CE.ICERRuleDAO

End Interface
