#Region "Imports directives"

Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Common.Exceptions
Imports Prilelia.IxleVo.Common.Core

Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial

#End Region

Public Class VATAllocationService
    Inherits SageBusinessObject
    Implements IVATAllocationService


#Region "Public Properties"

#Region "Properties from interface"

    ''' <summary>
    ''' Injected VATCode DAO to be used by the  
    ''' <see cref="T:Prilelia.IxleVo.Finance.Common.VATAllocationService"/>
    ''' </summary>
    ''' <remarks>This property is set by Spring IOC</remarks>
    Public Property VATCodeDAO As IVATCodeDAO Implements IVATAllocationService.VATCodeDAO

    ''' <summary>
    ''' Injected CERRule DAO to be used by the 
    ''' <see cref="T:Prilelia.IxleVo.Finance.Common.VATAllocationService"/>
    ''' </summary>
    ''' <remarks>This property is set by Spring IOC</remarks>
    Public Property CERRuleDAO As ICERRuleDAO Implements IVATAllocationService.CERRuleDAO


    ''' <summary>
    ''' Use zero rated lines as if they were taxable when allocating the VAT amount entered
    ''' </summary>
    Public Property AllocateToZeroRated As Boolean Implements IVATAllocationService.AllocateToZeroRated

    ''' <summary>
    ''' Conversion data from foreign to base currency of the account (not module currency)
    ''' Should be set before calling any of these routines
    ''' </summary>
    Public Property AccountBaseCurrConv As CurrencyConvDTO Implements IVATAllocationService.AccountBaseCurrConv

    ''' <summary>
    ''' Module Ledger of the transaction being calculated
    ''' </summary>
    Public Property ModuleLedger As ModuleLedgerEnum Implements IVATAllocationService.ModuleLedger

    ''' <summary>
    ''' Use the VAT amount from the vat data record if supplied  by the user
    ''' </summary>
    ''' <remarks></remarks>
    Public Property UseEnteredVAT As Boolean Implements IVATAllocationService.UseEnteredVAT

    ''' <summary>
    ''' Allow VAT to be apportioned when VAT amount is zero
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AllowTotalForNonRecov As Boolean Implements IVATAllocationService.AllowTotalForNonRecov

#End Region

    ''' <summary>
    ''' Set to true if non-recoverable VAT should be calculated and deducted from the main VATItem data
    ''' </summary>
    Public Property UseNonRecoverableVAT As Boolean Implements IVATAllocationService.UseNonRecoverableVAT

#End Region

#Region "Public Methods"

#Region "Methods from interface"

    ''' <summary>
    ''' Calls internal routine to do the real work
    ''' </summary>
    ''' <param name="financialTransDetail"></param>
    ''' <remarks></remarks>
    Public Sub PopulateVATData(ByVal financialTransDetail As IFinancialTransDetail) Implements IVATAllocationService.PopulateVATData
        ' Clearing first stops repeated calls from stacking duplicate VAT items on the detail.
        financialTransDetail.VATData.Clear()
        CreateVATData(financialTransDetail, financialTransDetail.VATCode, True)
    End Sub

#Region "Private Methods"
    Private Sub CreateVATData(ByVal financialTransDetail As IFinancialTransDetail, ByVal vatCode As String, ByVal primaryVATCode As Boolean)

        ' Only Nothing is rejected here. An empty code goes on to the lookup.
        If vatCode Is Nothing Then Throw New VATCodeMissingException()
        Dim vatDetails As New VATItemDTO
        Dim detailHdr = financialTransDetail.ItemDTO

        '  Read VAT code rates
        Dim vatCodeData As VATCodeDTO
        With vatDetails
            ' Trailing spaces are dropped before lookup and storage, so VatCode comparisons
            ' elsewhere match.
            .VatCode = vatCode.TrimEnd
            vatCodeData = VATCodeDAO.GetData(.VatCode)
            If vatCodeData Is Nothing Then Throw New VATCodeNotFoundException(.VatCode)
        End With
        ' Apply vatable amount - with settlement discount
        If financialTransDetail.CurrencyValue Is Nothing Then
            Throw New Spring.Core.MethodInvocationException("CurrencyValue is not set")
        End If
        With vatDetails
            If ProjectConfig.DA0370 Then
                'If ledger has no value (ie vat code applies to all ledgers) nothing to check 
                If InStr(If(detailHdr.Batch.ModuleLedger = ModuleLedgerEnum.PL, "P", "R"), vatCodeData.Ledger) = 0 And vatCodeData.Ledger IsNot Nothing Then
                    Throw New InvalidLedgerIndicatorValidationException("This VAT Code " & .VatCode & " is not valid for this ledger.", .VatCode)
                End If
            End If

            ' Details that are not invoices get no settlement discount.
            Dim invoiceBase = TryCast(detailHdr, InvoiceBaseDTO)
            Dim settlementDiscount As SettlementDiscountDTO

            'Russian Conf: Mark SDs as Discounted Before Date 
            If Not SageConfig.GetBool("CESETTDISC") Then
                If invoiceBase IsNot Nothing Then
                    settlementDiscount = invoiceBase.SettlementDiscount1
                End If
            End If
            '  No SD set or use percent set out on SD if before date
            If settlementDiscount Is Nothing OrElse Not settlementDiscount.SettleByDate IsNot Nothing Then
                .CurrVatableAmount = financialTransDetail.CurrencyValue
            Else
                ' A missing percentage counts as zero. Example: 100 with 2.5% gives a vatable
                ' amount of 97.5.
                .CurrVatableAmount = financialTransDetail.CurrencyValue _
                                        - (((CDbl(financialTransDetail.CurrencyValue) * If(settlementDiscount.Percentage Is Nothing, 0, settlementDiscount.Percentage)) / 100))
            End If
            .PendingAccount = vatCodeData.PendingAccount
            .ContraAccount = vatCodeData.ContraAccount
            .NominalCode = vatCodeData.ControlAcct

            '   Only populate NonRecoverableVAT for DA0370
            If ProjectConfig.DA0370 Then
                ' Outside DA0370 the rate is zero, so later non-rec calculations on this item
                ' come to zero.
                .NonRecoverableRate = vatCodeData.NonRecovRate
            Else
                .NonRecoverableRate = 0
            End If

            ' Only the primary code on a goods line may carry an entered VAT amount. The
            ' percentage is then derived from it, e.g. 20 on 100 gives 20%. A zero vatable
            ' amount falls back to the code's rate to avoid dividing by zero.
            If primaryVATCode AndAlso financialTransDetail.VatAmount IsNot Nothing AndAlso _
               financialTransDetail.GoodsVATIndicator = "G" Then
                '   VAT amount only allowed with goods
                .PercentageUsed = If(.CurrVatableAmount <> 0, _
                                     financialTransDetail.VatAmount / _
                                     vatDetails.CurrVatableAmount * 100, vatCodeData.Percentage)

                .CurrVATAmount = financialTransDetail.VatAmount
            Else
                '  Get percentage from VatCode
                .PercentageUsed = vatCodeData.Percentage
                .CurrVATAmount = vatDetails.CurrVatableAmount * vatDetails.PercentageUsed / 100
                ' The computed amount is written back, so the detail carries VAT even when
                ' none was entered.
                If primaryVATCode Then financialTransDetail.VatAmount = vatDetails.CurrVATAmount
            End If

            If primaryVATCode Then financialTransDetail.VATPercentage = .PercentageUsed

            ' set local equivalents of above
            .LocalNonRecVAT = detailHdr.AccountBaseCurrConv.ConvertToWithoutRounding(.CurrNonRecVAT)
            .LocalVATAmount = detailHdr.AccountBaseCurrConv.ConvertWithoutRounding(.CurrVATAmount)

            '  Round to Round Method
            .RoundRule = String.Empty

            ' The string overload is used here because vatDetails.RoundRule was just cleared.
            If DoDA0370Round(vatCodeData.RoundRule) Then
                '  Get CER Rule
                Dim cerRule As CERRuleDTO = CERRuleDAO.GetData(vatCodeData.RoundRule)
                If cerRule IsNot Nothing Then
                    .RoundRule = vatCodeData.RoundRule
                    .RoundMethod = cerRule.RoundMethod
                    'Take account of CEVatround policy = none
                    If SageConfig.GetString("CEVATROUND") <> "NONE" Or _
                            cerRule.UseTransDp <> "T" Then
                        ' Only the NONE policy combined with a rule using transaction decimals
                        ' falls back to the currency's own unit.
                        .SmallestUnit = cerRule.SmallestUnit
                    Else
                        .SmallestUnit = 1 / (10 ^ detailHdr.AccountBaseCurrConv.DecimalPlaces)
                    End If
                Else
                    Throw New ApplicationException(String.Format("Round rule {0} not found", vatCodeData.RoundRule))
                End If
            Else
                ' Example: 2 decimal places gives a smallest unit of 0.01.
                .SmallestUnit = 1 / (10 ^ detailHdr.AccountBaseCurrConv.DecimalPlaces)
            End If

            '  Complete rounding for the detail
            .RoundCurrVatAmount = .CurrVATAmount
            ' These hold unrounded values until RoundVATItem runs on the item.
            .RoundLocalVatAmount = .LocalVATAmount
        End With

        'Add the item to the Detail.VATData Collection
        financialTransDetail.VATData.Add(vatDetails)

        ' Add secondary vat code info if any.
        If Not String.IsNullOrWhiteSpace(vatCodeData.SecondVatCode) Then
            ' The second code is processed with primaryVATCode False, so it never overwrites
            ' the detail's VAT amount or percentage. A chain of second codes is followed the
            ' same way.
            CreateVATData(financialTransDetail, vatCodeData.SecondVatCode, False)
            ' This is set after the nested call returns. With a chain A → B → C, the detail
            ' ends up holding B.
            financialTransDetail.SupplementaryVATCode = vatCodeData.SecondVatCode
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Round a VATItemDTO vat amount fields (used when vat amount entered)
    ''' </summary>
    ''' <param name="vatItem">DTO to process</param>
    ''' <remarks>
    ''' The CurrVatAmount is rounded into RoundCurrVATAmount and
    ''' LocalVATAmount rounded into RoundLocalVatAmount
    ''' </remarks>
    Public Sub RoundVATItem(ByVal vatItem As VATItemDTO) Implements IVATAllocationService.RoundVATItem
        With vatItem
            ' Under DA0370 both rounded values come from the currency amount. Otherwise
            ' currency and local are each rounded to their own decimal places.
            If DoDA0370Round(vatItem) Then
                .RoundCurrVatAmount = DA0370RoundCurr(.CurrVATAmount, vatItem)
                '  Get local value from currency rounded value with correct rate (this may not be base
                .RoundLocalVatAmount = DA0370RoundLocal(.CurrVATAmount, vatItem)
            Else
                .RoundCurrVatAmount = NewRound(.CurrVATAmount, AccountBaseCurrConv.DecimalPlaces)
                .RoundLocalVatAmount = NewRound(.LocalVATAmount, SageConfig.LocDp)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Round VAT Item vat amount
    ''' </summary>
    ''' <param name="vatItem">DTO to process</param>
    ''' <remarks>
    ''' The CurrNonRecVAMount is rounded and LocalNonRecVATAmount rounded 
    ''' </remarks>
    Public Sub RoundCurrNonRecVAT(ByVal vatItem As VATItemDTO) Implements IVATAllocationService.RoundCurrNonRecVAT
        With vatItem
            If DoDA0370Round(vatItem) Then
                ' CurrNonRecVAT is overwritten here, so the local value below is derived from
                ' the already rounded currency amount.
                .CurrNonRecVAT = DA0370RoundCurr(.CurrNonRecVAT, vatItem)
                '  Get local value from currency rounded value with correct rate (this may not be base
                .LocalNonRecVAT = DA0370RoundLocal(.CurrNonRecVAT, vatItem)
            Else
                .CurrNonRecVAT = NewRound(.CurrNonRecVAT, AccountBaseCurrConv.DecimalPlaces)
                .LocalNonRecVAT = NewRound(.LocalNonRecVAT, SageConfig.LocDp)
            End If
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Work out if the DA0370 rounding should be applied 
    ''' </summary>
    ''' <param name="vatItem">VAT item to test</param>
    ''' <returns>True if DA0370 rounding should be applied</returns>
    ''' <remarks>DA0370 active, round rule set on vat item, cevatround policy set to transaction or base</remarks>
    Protected Function DoDA0370Round(ByVal vatItem As VATItemDTO) As Boolean
        Return DoDA0370Round(vatItem.RoundRule)
    End Function

    ''' <summary>
    ''' Work out if the DA0370 rounding should be applied 
    ''' </summary>
    ''' <param name="roundRule"></param>
    ''' <returns>True if DA0370 rounding should be applied</returns>
    ''' <remarks>DA0370 active, round rule set on vat item, cevatround policy set to transaction or base</remarks>
    Public Function DoDA0370Round(ByVal roundRule As String) As Boolean
        ' DA0370 rounding needs all three: the project setting on, a TRANSACTION or BASE
        ' policy, and a non-blank round rule.
        If ProjectConfig.DA0370 Then
            If SageConfig.GetString("CEVATROUND") = "TRANSACTION" OrElse _
                SageConfig.GetString("CEVATROUND") = "BASE" Then
                If Not String.IsNullOrWhiteSpace(roundRule) Then Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Round and return calculated DA0370 values
    ''' </summary>
    ''' <param name="currAmount">Currency value to be rounded</param>
    ''' <param name="currRndAmount">Returns rounded vat value in currency</param>
    ''' <param name="localRndAmount">Returns rounded vat value in local</param>
    ''' <param name="vatItem">Used to get rounding instructions</param>
    ''' <remarks></remarks>
    Protected Sub DA0370RoundCurrLocal(ByVal currAmount As Double, ByRef currRndAmount As Double, ByRef localRndAmount As Double, ByVal vatItem As VATItemDTO)
        ' If CEVatround = BASE then we need to round the rate conv base amount and not the transaction amount
        Dim roundBase = (SageConfig.GetString("CEVATROUND") = "BASE")

        '  Ensure the base amount is positive during rounding to avoid difefrences between +ve and -ve amounts after rounding.
        '  This compensates for DA0370Round's usage of Math.Ceiling which will change rounded -ve amounts to rounded magnitide of +ve value minus 1.
        Dim rndBaseAmount As Double
        ' Rounding runs on the magnitude, and DA0370Round puts the sign back. With BASE, the
        ' amount is first turned into base by dividing by the exchange rate. Example: 10.07 at
        ' rate 1.25 is 8.056, which rounds to 8.06 at a 0.01 unit. Multiplying back gives
        ' 10.075 before rounding to currency places.
        If roundBase Then
            rndBaseAmount = System.Math.Abs(currAmount / AccountBaseCurrConv.ExchangeRate)
        Else
            rndBaseAmount = System.Math.Abs(currAmount)
        End If
        ' Round base value (convert back in transaction currency when we use it in the return values below
        rndBaseAmount = DA0370Round(rndBaseAmount, vatItem)

        If roundBase Then
            ' With BASE, the base figure is the rounded one, so the currency value is derived
            ' from it. Otherwise the currency figure is rounded first and local is derived by
            ' dividing by the rate.
            currRndAmount = NewRound(rndBaseAmount * AccountBaseCurrConv.ExchangeRate, AccountBaseCurrConv.DecimalPlaces)
            localRndAmount = NewRound(rndBaseAmount, SageConfig.LocDp)
        Else
            currRndAmount = NewRound(rndBaseAmount, AccountBaseCurrConv.DecimalPlaces)
            localRndAmount = NewRound(rndBaseAmount / AccountBaseCurrConv.ExchangeRate, SageConfig.LocDp)
        End If
    End Sub

    ''' <summary>
    ''' Round and return calculated DA0370 value for the currency value
    ''' </summary>
    ''' <param name="currAmount">Currency value to be rounded</param>
    ''' <param name="vatItem">Used to get rounding instructions</param>
    ''' <remarks></remarks>
    Protected Function DA0370RoundCurr(ByVal currAmount As Double, ByVal vatItem As VATItemDTO) As Double
        ' If CEVatround = BASE then we need to round the rate conv base amount and not the transaction amount
        Dim roundBase = (SageConfig.GetString("CEVATROUND") = "BASE")

        '  Ensure the base amount is positive during rounding to avoid differences between +ve and -ve amounts after rounding.
        '  This compensates for DA0370Round's usage of Math.Ceiling which will change rounded -ve amounts to rounded magnitide of +ve value minus 1.
        Dim rndBaseAmount As Double
        If roundBase Then
            rndBaseAmount = System.Math.Abs(currAmount / AccountBaseCurrConv.ExchangeRate)
        Else
            rndBaseAmount = System.Math.Abs(currAmount)
        End If

        ' Round base value (convert back in transaction currency when we use it in the return values below
        rndBaseAmount = DA0370Round(rndBaseAmount, vatItem)

        If roundBase Then
            Return NewRound(rndBaseAmount * AccountBaseCurrConv.ExchangeRate, AccountBaseCurrConv.DecimalPlaces)
        Else
            Return NewRound(rndBaseAmount, AccountBaseCurrConv.DecimalPlaces)
        End If

    End Function


    ''' <summary>
    ''' Round and return calculated DA0370 values
    ''' </summary>
    ''' <param name="currAmount">Currency value to be rounded</param>
    ''' <param name="vatItem">Used to get rounding instructions</param>
    ''' <remarks></remarks>
    Protected Function DA0370RoundLocal(ByVal currAmount As Double, ByVal vatItem As VATItemDTO) As Double
        ' If CEVatround = BASE then we need to round the rate conv base amount and not the transaction amount
        Dim roundBase = (SageConfig.GetString("CEVATROUND") = "BASE")

        '  Ensure the base amount is positive during rounding to avoid difefrences between +ve and -ve amounts after rounding.
        '  This compensates for DA0370Round's usage of Math.Ceiling which will change rounded -ve amounts to rounded magnitide of +ve value minus 1.
        Dim rndBaseAmount As Double
        If roundBase Then
            rndBaseAmount = System.Math.Abs(currAmount / AccountBaseCurrConv.ExchangeRate)
        Else
            rndBaseAmount = System.Math.Abs(currAmount)
        End If

        ' Round base value (convert back in transaction currency when we use it in the return values below
        rndBaseAmount = DA0370Round(rndBaseAmount, vatItem)

        If roundBase Then
            Return NewRound(rndBaseAmount, SageConfig.LocDp)
        Else
            Return NewRound(rndBaseAmount / AccountBaseCurrConv.ExchangeRate, SageConfig.LocDp)
        End If
    End Function


    ''' <summary>
    ''' Round amount using smallest unit and round method nominated
    ''' </summary>
    ''' <param name="amount">Amount to be rounded</param>
    ''' <param name="vatItem"></param>
    ''' <returns>Rounded amount</returns>
    ''' <remarks></remarks>
    Protected Function DA0370Round(ByVal amount As Double, ByVal vatItem As VATItemDTO) As Double
        ' SmallestUnit is set per item by CreateVATData. An item that never went through it,
        ' or was built by hand, stops here.
        If vatItem.SmallestUnit = 0 Then Throw New Spring.Core.MethodInvocationException("DA0370Round called with smallestunit on vatitem not set")
        '  Calculate number of smallest  units
        Dim noOfUnits As Double = amount / (vatItem.SmallestUnit)
        '  Apply rounding method
        Select Case vatItem.RoundMethod
            ' Methods on a value of 2.5 units: "0" ceiling gives 3, "1" truncate gives 2, "2"
            ' half up gives 3, "3" half down gives 2. At 2.3 units they give 3, 2, 2 and 2.
            ' Any other method leaves the unit count unrounded.
            Case "0"
                noOfUnits = Math.Ceiling(noOfUnits)
            Case "1"
                noOfUnits = Int(noOfUnits)
            Case "2"
                noOfUnits = Int(noOfUnits + 0.5)
            Case "3"
                noOfUnits = Math.Ceiling((noOfUnits - 0.5))
        End Select

        '  Reapply smallest Unit and sign
        If vatItem.CurrVATAmount < 0 Then
            ' The sign comes from vatItem.CurrVATAmount, not from the amount passed in.
            ' Callers pass an absolute value, so rounding non-rec or summary totals takes the
            ' sign of the item's VAT amount.
            Return -(noOfUnits * vatItem.SmallestUnit) ' Keep amount negative
        Else
            Return noOfUnits * vatItem.SmallestUnit ' Keep amount positive
        End If
    End Function

#Region "Methods from interface"
    ''' <summary>
    ''' Calls internal routine that takes option parameter 'currTotalVAT'
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ApportionVATCodeTotals(ByVal transItem As IFinancialTransItem, ByVal currTotalVAT As Double) Implements IVATAllocationService.ApportionVATCodeTotals
        InternalApportionVATCodeTotals(transItem, currTotalVAT)
    End Sub

    ''' <summary>
    ''' Calls internal routine
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ApportionVATCodeTotals(ByVal transItem As IFinancialTransItem) Implements IVATAllocationService.ApportionVATCodeTotals
        InternalApportionVATCodeTotals(transItem)
    End Sub

    Private Sub InternalApportionVATCodeTotals(ByVal transItem As IFinancialTransItem, Optional ByVal currTotalVAT As Double? = Nothing)

        ' Allocate VAT to VATITem List (VATSummary if VAT Amount entered by User)

        Dim applyTotal = False
        ' When a total is supplied, it is spread first over the summary lines. Each summary
        ' line's rounded amount is then spread over the detail VAT items with that code.
        If currTotalVAT IsNot Nothing Then
            applyTotal = True
            ' Allocate as entered
            AllocateVATToList(transItem.VATSummaryList, currTotalVAT)
        End If

        ' Allocate VAT for each VATCode
        For Each vatSummaryItem In transItem.VATSummaryList
            ' Get array of VATITems for both Goods and Vat lines (currently either one or the other only)
            Dim vatItems As New List(Of VATItemDTO)

            For Each tranDetail In transItem.Details
                For Each vItem In tranDetail.VATData
                    If vItem.VatCode = vatSummaryItem.VatCode Then
                        vatItems.Add(vItem)
                    End If
                Next
            Next

            ' Codes with a summary line but no detail items are skipped.
            If vatItems.Count > 0 Then

                '  Allocate vat for this vat code to items
                AllocateVATToList(vatItems, vatSummaryItem.RoundCurrVatAmount, vatSummaryItem.VatCode, applyTotal)
            End If
        Next
    End Sub
#End Region

    ''' <summary>
    ''' A line's share of an apportioned VAT total: its VAT amount, or, with zero-rated allocation
    ''' forced, its goods at the percentage used (100 for zero-rated lines).
    ''' </summary>
    Private Function AllocationShare(ByVal vatItem As VATItemDTO) As Double
        Return If(AllocateToZeroRated, CDbl(vatItem.CurrVatableAmount) * CDbl(vatItem.PercentageUsed) / 100, CDbl(vatItem.CurrVATAmount))
    End Function

    ''' <summary>
    ''' Apportion the given VAT amount onto the VATItems in the collection
    ''' </summary>
    ''' <param name="allocCol">List of VATItems to apportion the VAT</param>
    ''' <param name="forceCurrTotalVAT">Currency Total VAT</param>
    ''' <remarks></remarks>
    Private Sub AllocateVATToList(ByVal allocCol As IEnumerable(Of VATItemDTO), ByVal forceCurrTotalVAT As Double)
        AllocateVATToList(allocCol, forceCurrTotalVAT, "", True)
    End Sub


    ''' <summary>
    ''' Apportion the given VAT amount onto the VATItems in the collection
    ''' </summary>
    ''' <param name="allocCol">List of VATItems to apportion the VAT</param>
    ''' <param name="forceCurrTotalVAT">Currency Total VAT</param>
    ''' <remarks></remarks>
    Private Sub AllocateVATToList(ByVal allocCol As IEnumerable(Of VATItemDTO), ByVal forceCurrTotalVAT As Double, ByVal vatCode As String, ByVal apportionTotal As Boolean)

        'If not vatCode specified (e.g. line without total specified) the process all vat items in the list
        Dim vatItemList As IEnumerable(Of VATItemDTO)
        ' An empty or blank vatCode means the whole list is used unfiltered.
        If String.IsNullOrWhiteSpace(vatCode) Then
            vatItemList = allocCol
        Else
            'Filter for lines for vat code value
            vatItemList = (From allocItem In allocCol
                           Where allocItem.VatCode = vatCode).ToList
        End If
        ' Only calc if VAT amount
        If forceCurrTotalVAT <> 0.0 Then

            ' Round the user-entered amount to the currency decimal places
            forceCurrTotalVAT = NewRound(forceCurrTotalVAT, AccountBaseCurrConv.DecimalPlaces)

            Dim goodsCurrVATAmount As Double
            Dim vatItemCurrTotalVAT As Double
            Dim goodsRoundedCurrTotalVAT As Double
            Dim percentTotalUsed As Double
            Dim numLinesUsed As Long

            ' Accumulate totals of goods and vat from pay/rec totals
            Dim allowCalc As Boolean = False

            For Each vatItem In vatItemList
                ' Add to totals
                goodsCurrVATAmount = goodsCurrVATAmount + vatItem.CurrVatableAmount
                ' This writes 100 onto the item itself, so a zero-rated line keeps
                ' PercentageUsed = 100 after the call.
                If AllocateToZeroRated And vatItem.PercentageUsed = 0 Then
                    vatItem.PercentageUsed = 100.0
                End If
                percentTotalUsed = percentTotalUsed + vatItem.PercentageUsed
                goodsRoundedCurrTotalVAT += vatItem.RoundCurrVatAmount
                If vatItem.RoundCurrVatAmount = 0 Then
                    'Nothing to do here - see below
                Else
                    allowCalc = True
                End If
            Next


            ' if VAT is set but no lines with VAT found throw error
            ' Must check % lines as well because if only zero % lines then CalcLocal Total will be zero
            If (forceCurrTotalVAT = 0 = False) And (allowCalc = False) _
                And AllocateToZeroRated = False Then
                Throw New VATAllocationListException("Allocating VAT amount, but no lines found with percentage > 0 and goods amount")
            End If

            ' Apply VAT to lines if forcing TotalVAT (or if no vat yet allocated)
            If forceCurrTotalVAT <> goodsRoundedCurrTotalVAT Then
                ' Without apportionTotal the existing line amounts are kept, and only the
                ' penny adjustment below is applied.
                If apportionTotal Then
                    '  Apportion VAT based on totals of net value (goods) and % used
                    Dim totalVATDivider As Double = 0
                    Dim vatItemCurrVATAmount As Double
                    Dim savedRateBaseDP As Integer

                    '      Need to do the divider first, then calc for each line to avoid unrepeatable maths rounding
                    For Each vatItemOriginal In vatItemList
                        ' In VB, comparing a string with Nothing gives True for the empty
                        ' string. So the "all items" call, which passes "", includes every
                        ' line here.
                        If vatItemOriginal.VatCode = vatCode _
                        Or vatCode = Nothing Then
                            ' Add Goods/(Goods * vat Percentage)
                            totalVATDivider = totalVATDivider + AllocationShare(vatItemOriginal) _
                                                / CDbl(goodsCurrVATAmount * percentTotalUsed)
                        End If
                    Next


                    ' Set first value to default
                    goodsRoundedCurrTotalVAT = 0

                    For Each vatItem In vatItemList

                        With vatItem
                            ' Divider was [c]urrency base, so calc vat in that, 
                            ' then turn to base and let that round to 2dp as usual
                            ' This will be sure to give whole numbers
                            .CurrVATAmount = forceCurrTotalVAT _
                                                * AllocationShare(vatItem) _
                                                / CDbl(totalVATDivider * goodsCurrVATAmount _
                                                * percentTotalUsed)


                            ' BaseDp is lifted to 9 only for this Convert, so the local amount
                            ' keeps near-unrounded precision for the rounding step below. It
                            ' must be put back, because the same conversion object is used by
                            ' every later call.
                            savedRateBaseDP = AccountBaseCurrConv.BaseDp
                            AccountBaseCurrConv.BaseDp = 9

                            .LocalVATAmount = AccountBaseCurrConv.Convert(CDbl(.CurrVATAmount))

                            AccountBaseCurrConv.BaseDp = savedRateBaseDP


                            ' Calc rounding differently for tax codes (DA0370 default)
                            If ProjectConfig.DA0370 Then

                                'clone VATITEM with updated currVatAmt in preparation for rounding
                                Dim vatItemNonRounded = CType(vatItem.Clone, VATItemDTO)
                                ' Rounding runs on a copy of the item carrying the new
                                ' CurrVATAmount. Only the two rounded amounts are copied back
                                ' onto the line.
                                With vatItemNonRounded
                                    .CurrVATAmount = vatItem.CurrVATAmount
                                End With
                                '  Complete rounding for the detail
                                RoundVATItem(vatItemNonRounded)
                                .RoundCurrVatAmount = vatItemNonRounded.RoundCurrVatAmount
                                .RoundLocalVatAmount = vatItemNonRounded.RoundLocalVatAmount

                            Else
                                .RoundCurrVatAmount = NewRound(vatItem.CurrVATAmount, AccountBaseCurrConv.DecimalPlaces)
                                .RoundLocalVatAmount = AccountBaseCurrConv.Convert(vatItem.RoundCurrVatAmount)
                            End If

                            ' Calc totals
                            goodsRoundedCurrTotalVAT = goodsRoundedCurrTotalVAT + .RoundCurrVatAmount
                            vatItemCurrTotalVAT = vatItemCurrTotalVAT + CDbl(.CurrVATAmount)
                        End With
                    Next

                End If

                '  Ensure goods curr amount is rounded
                goodsRoundedCurrTotalVAT = NewRound(goodsRoundedCurrTotalVAT, AccountBaseCurrConv.DecimalPlaces)

                ' Is all vat apportioned
                ' Allocate the rounding amount 1 penny (cent etc.) at a time to each line until there is no difference
                numLinesUsed = 0
                ' Example: an entered 10.00 over three lines rounded to 3.33 leaves 0.01. That
                ' penny goes to the first line with a non-zero rounded amount.
                Dim roundDiff As Double = NewRound((forceCurrTotalVAT - goodsRoundedCurrTotalVAT), AccountBaseCurrConv.DecimalPlaces)

                While (roundDiff = 0 = False) And numLinesUsed < 10000
                    Dim allLinesDone As Boolean = True
                    For Each vatItem As VATItemDTO In vatItemList
                        With vatItem
                            ' Lines whose rounded VAT is zero never take an adjustment. Each
                            ' step is the line's own SmallestUnit, and a line is skipped once
                            ' the gap is smaller than that unit.
                            If (.RoundCurrVatAmount = 0 = False) AndAlso (System.Math.Abs(roundDiff) >= .SmallestUnit) Then
                                allLinesDone = False
                                Dim penny As Double = .SmallestUnit
                                ' The direction of each step follows which side of the entered
                                ' total the running sum is on.
                                If goodsRoundedCurrTotalVAT > forceCurrTotalVAT Then
                                    penny = -penny
                                End If

                                .RoundCurrVatAmount = .RoundCurrVatAmount + penny
                                goodsRoundedCurrTotalVAT = goodsRoundedCurrTotalVAT + penny
                                goodsRoundedCurrTotalVAT = NewRound(goodsRoundedCurrTotalVAT, AccountBaseCurrConv.DecimalPlaces)
                                roundDiff = NewRound((forceCurrTotalVAT - goodsRoundedCurrTotalVAT), AccountBaseCurrConv.DecimalPlaces)

                                'Exit as soon as there is no difference left
                                If roundDiff = 0 Then Exit For
                            End If
                        End With
                    Next
                    ' If every line was skipped and a difference remains, no further pass can
                    ' move it. The loop stops rather than spinning.
                    If allLinesDone And (roundDiff = 0 = False) Then
                        ' exit loop in case problem with round totals
                        Exit While
                    End If
                End While

                ' If local currency is 1 then just copy currency figures into local equivalents plus apply rounding
                If AccountBaseCurrConv.ExchangeRate = 1 Then
                    For Each vatItem As VATItemDTO In allocCol
                        With vatItem
                            .LocalVATAmount = .CurrVATAmount
                            .RoundLocalVatAmount = .RoundCurrVatAmount

                        End With
                    Next vatItem
                End If

                ' Complain if we couldn't allocate all differences
                If numLinesUsed >= 1000 Then
                    Throw New VATAllocationListException("Gave up trying to correct VAT")
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Calculate Non-recoverable VAT, based on VATCode totals rather than
    ''' apportioning record by record
    ''' Must be used on all lines after the non-rec amounts have been apportioned
    ''' </summary>
    ''' <param name="transItem">Transaction total to be processed</param>
    ''' <remarks></remarks>
    Public Sub CalcNonRecVATByCode(ByVal transItem As IFinancialTransItem) Implements IVATAllocationService.CalcNonRecVATByCode

        Dim rndCurrDP As Integer = transItem.AccountBaseCurrConv.DecimalPlaces

        For Each vatSumItem In transItem.VATSummaryList
            ' Calc the nonRec VAT on HDR script list
            vatSumItem.CurrNonRecVAT = 0
            vatSumItem.LocalNonRecVAT = 0

            Dim detNetAmount As Double
            Dim nonRecVATAmount As Double = 0
            Dim goodsNonRecAllowed As Double = 0
            Dim goodsDebitCurrNetAmount As Double = 0
            Dim goodsCreditCurrNetAmount As Double = 0
            Dim goodsDebitNonRecAllowed As Double = 0
            Dim goodsCreditNonRecAllowed As Double = 0
            Dim goodsDebitVATAmount As Double = 0
            Dim goodsVATAmount As Double = 0
            Dim adjnonRecVATAmount As Double = 0
            Dim allocNonRecVat As Double
            Dim vatAmountDebit As Double
            Dim vatAmountCredit As Double

            For Each tranDetail In transItem.Details
                For Each vatItem In tranDetail.VATData
                    'Account for VAT at different non-recoverable rates under the same VAT code eg VAT1
                    With vatItem
                        If .VatCode = vatSumItem.VatCode Then
                            '  Take VAT amount to be used from settings on rounding for this vatCode
                            Dim currVATAmount As Double
                            ' DA0370 rounding works from the unrounded VAT amount. Otherwise
                            ' the already rounded amount is used, so non-rec figures start
                            ' from what is posted.
                            If DoDA0370Round(vatItem) Then
                                currVATAmount = .CurrVATAmount
                            Else
                                currVATAmount = .RoundCurrVatAmount
                            End If

                            ' Calc non recovery of VAT amount
                            If tranDetail.CurrNonRecoverableVat Is Nothing Then
                                .CurrNonRecVAT = currVATAmount * .NonRecoverableRate / 100
                                .LocalNonRecVAT = .LocalVATAmount * .NonRecoverableRate / 100
                            Else
                                '   Use manual entered nonrec Vat
                                .CurrNonRecVAT = tranDetail.CurrNonRecoverableVat
                                tranDetail.LocalNonRecoverableVAT = AccountBaseCurrConv.Convert(tranDetail.CurrNonRecoverableVat)
                                .LocalNonRecVAT = tranDetail.LocalNonRecoverableVAT
                            End If

                            ' Calculate vat amount per detail allowed by non-recovery rate 
                            Dim detNonRecAllowed As Double = currVATAmount - (.NonRecoverableRate / 100 * currVATAmount)

                            ' Accumulating recoverable total for vat summary record (both +ve and -ve lines)
                            goodsNonRecAllowed = goodsNonRecAllowed + detNonRecAllowed

                            'Accumulating VAT totals of all goods lines
                            goodsVATAmount = goodsVATAmount + currVATAmount
                            ' Lines with a net amount of exactly zero fall into the credit
                            ' totals.
                            If .CurrNetAmount > 0 Then
                                'accumulating totals of only +ve goods lines
                                goodsDebitNonRecAllowed = goodsDebitNonRecAllowed + detNonRecAllowed
                                goodsDebitCurrNetAmount = goodsDebitCurrNetAmount + .CurrNetAmount
                                goodsDebitVATAmount = goodsDebitVATAmount + currVATAmount
                            Else
                                'accumulating totals of only -ve goods lines
                                goodsCreditNonRecAllowed = goodsCreditNonRecAllowed + detNonRecAllowed
                                goodsCreditCurrNetAmount = goodsCreditCurrNetAmount + .CurrNetAmount
                            End If

                            ' Calculate non recov vat amount
                            ' Work out value of allowable non recoverable vat
                            If DoDA0370Round(vatItem) Then
                                currVATAmount = currVATAmount - .CurrNonRecVAT
                            Else
                                currVATAmount = NewRound(currVATAmount - .CurrNonRecVAT, rndCurrDP)
                            End If

                            ' Accumulate values for vatcode summary entry
                            nonRecVATAmount = nonRecVATAmount + currVATAmount
                            ' This total is rounded at each step, so it matches the sum of the
                            ' per-line rounded non-rec amounts.
                            adjnonRecVATAmount = NewRound(adjnonRecVATAmount + .CurrNonRecVAT, rndCurrDP)

                        End If
                    End With
                Next
            Next

            '   Rounding of summary line non-rec calculations
            goodsNonRecAllowed = DA0370RoundCurr(goodsNonRecAllowed, vatSumItem)
            goodsDebitNonRecAllowed = DA0370RoundCurr(goodsDebitNonRecAllowed, vatSumItem)
            goodsCreditNonRecAllowed = DA0370RoundCurr(goodsCreditNonRecAllowed, vatSumItem)
            goodsVATAmount = DA0370RoundCurr(goodsVATAmount, vatSumItem)
            goodsDebitVATAmount = DA0370RoundCurr(goodsDebitVATAmount, vatSumItem)

            ' Calc VatCodeSummary amounts (nonRec)
            allocNonRecVat = NewRound(goodsVATAmount - goodsNonRecAllowed, rndCurrDP)
            vatSumItem.CurrNonRecVAT = allocNonRecVat
            vatSumItem.LocalNonRecVAT = transItem.AccountBaseCurrConv.Convert(allocNonRecVat)

            vatAmountDebit = NewRound(goodsDebitVATAmount - goodsDebitNonRecAllowed, rndCurrDP)
            ' Credit is taken as the remainder, so debit plus credit always equals the summary
            ' non-rec amount.
            vatAmountCredit = NewRound(allocNonRecVat - vatAmountDebit, rndCurrDP)

            ' Lines are only reapportioned when their rounded non-rec amounts do not add up to
            ' the summary figure.
            Dim diff = NewRound(allocNonRecVat - adjnonRecVATAmount, rndCurrDP)

            '  Sort out penny rounding
            If diff <> 0 Then
                Dim j As Integer = 0
                Dim detIndex As Integer
                Dim negDetIndex As Integer
                Dim allocNonRecVatCrd As Double = vatAmountCredit
                Dim allocNonRecVatDbt As Double = vatAmountDebit


                ' Allocate non-recoverable vAT amount to details based on Net Amount as a percentage of Goods,
                ' Otherwise can result in small rounding differences between header and detail amounts
                For Each tranDetail In transItem.Details
                    For Each vatItem In tranDetail.VATData
                        With vatItem
                            If .VatCode = vatSumItem.VatCode Then
                                ' Currency amount for the detail
                                detNetAmount = NewRound(.CurrVatableAmount, transItem.AccountBaseCurrConv.DecimalPlaces)

                                Dim detAllocNonrecVat As Double
                                ' Here lines are grouped by the sign of their non-rec VAT,
                                ' whereas the totals above grouped them by net amount.
                                If .CurrNonRecVAT < 0 Then 'Goods credit
                                    If Not goodsCreditCurrNetAmount = 0 Then
                                        '  Apportion a detail's non-recoverable VAT from the summary record based on detail's 
                                        '  net amount as a percentage of the summary record's net amount.
                                        detAllocNonrecVat = NewRound(detNetAmount / goodsCreditCurrNetAmount * vatAmountCredit, rndCurrDP)

                                        allocNonRecVatCrd = NewRound(allocNonRecVatCrd - detAllocNonrecVat, rndCurrDP)
                                        .CurrNonRecVAT = detAllocNonrecVat
                                    End If
                                Else
                                    If Not goodsDebitCurrNetAmount = 0 Then
                                        '  Apportion a detail's non-recoverable VAT from the summary record based on detail's 
                                        '  net amount as a percentage of the summary record's net amount.
                                        detAllocNonrecVat = NewRound(detNetAmount / goodsDebitCurrNetAmount * vatAmountDebit, rndCurrDP)

                                        allocNonRecVatDbt = NewRound(allocNonRecVatDbt - detAllocNonrecVat, rndCurrDP)
                                        .CurrNonRecVAT = detAllocNonrecVat
                                    End If

                                End If
                                ' Work out first and last detail lines
                                If .CurrNonRecVAT > 0 Then
                                    ' After the loop these hold the last positive line and the
                                    ' last other line of this code. Any leftover pennies go
                                    ' there.
                                    detIndex = j
                                Else
                                    negDetIndex = j
                                End If
                            End If
                        End With
                    Next
                    ' j counts the details, so it indexes transItem.Details.
                    j += 1
                Next


                '   Apply pennies difference to first and last detail lines
                If Not allocNonRecVatDbt = 0 Then
                    ' The leftover is added to the first VAT item of the chosen detail.
                    Dim debitVatItem = transItem.Details(detIndex).VATData(0)
                    debitVatItem.CurrNonRecVAT = NewRound(debitVatItem.CurrNonRecVAT + allocNonRecVatDbt, rndCurrDP)
                End If

                If Not allocNonRecVatCrd = 0 Then
                    Dim creditVatItem = transItem.Details(negDetIndex).VATData(0)
                    creditVatItem.CurrNonRecVAT = NewRound(creditVatItem.CurrNonRecVAT + allocNonRecVatCrd, rndCurrDP)
                End If
            End If
        Next
    End Sub

    'Goods lines could be Tax or Non-Tax. Also vatassist is being called twice, one for goods and other for non-goods lines. 
    Public Sub PopulateVATDetailsFromVATLines(ByVal financialTransItem As IFinancialTransItem) Implements IVATAllocationService.PopulateVATDetailsFromVATLines


        ' Create VATData record for Goods lines
        For Each financialTransDetail In (From financialTransDetail1 In financialTransItem.Details _
                                        Where financialTransDetail1.GoodsVATIndicator = "G")

            ' Clearing the amount makes CreateVATData take the percentage from the VAT code.
            ' It is not derived from a previously stored amount.
            financialTransDetail.VatAmount = Nothing
            PopulateVATData(financialTransDetail)
            For Each vatItem In financialTransDetail.VATData
                RoundVATItem(vatItem)
            Next
        Next

        ' Create VATSummaryList at header level summary
        ' Initialise
        financialTransItem.VATSummaryList = New ListVatItemsByVatCode

        'populate VATSummaryList from the vat lines
        For Each financialTransDetail In (From financialTransDetail1 In financialTransItem.Details _
                                          Where financialTransDetail1.GoodsVATIndicator = "V")

            Dim vatSummaryItem As New VATItemDTO
            vatSummaryItem.VatCode = financialTransDetail.VATCode
            With vatSummaryItem
                .PercentageUsed = If(financialTransDetail.VATPercentage Is Nothing, 0, financialTransDetail.VATPercentage)
                .CurrVATAmount = financialTransDetail.CurrencyValue
                .LocalVATAmount = financialTransDetail.LocalValue
                ' The VAT line's values are taken as already rounded, and are spread onto the
                ' goods lines below.
                .RoundCurrVatAmount = financialTransDetail.CurrencyValue
                .RoundLocalVatAmount = financialTransDetail.LocalValue
            End With

            financialTransItem.VATSummaryList.Add(vatSummaryItem)
        Next

        ' Allocate vatamount from VATSummaryList to VATItems of goods lines, based on both goods and vat amounts
        For Each vatSummaryItem In financialTransItem.VATSummaryList
            ' Account for VAT at different percentage rates under the same VAT code eg VAT1
            '  Not supplying any %'s is special mode to allow VAT to be allocated as a total only item.
            ' Actual % totals are supplied here.
            AccountBaseCurrConv = financialTransItem.AccountBaseCurrConv

            'Force to apply vat at zero rate 
            AllocateToZeroRated = True

            Dim vatItems As New List(Of VATItemDTO)

            For Each tranDetail In financialTransItem.Details
                ' The filter is on the detail, so every VAT item of a matching goods line is
                ' included. AllocateVATToList then narrows them to this code.
                vatItems.AddRange((From vatItem In tranDetail.VATData
                                   Where tranDetail.VATCode = vatSummaryItem.VatCode _
                                   And tranDetail.GoodsVATIndicator = "G"))
            Next

            AllowTotalForNonRecov = True

            ' With zero-rated allocation forced on, zero-rated goods lines take a share of the
            ' VAT line's amount.
            AllocateVATToList(vatItems, vatSummaryItem.RoundCurrVatAmount, vatSummaryItem.VatCode, True)

            ' These flags are set only around this call and reset afterwards, so later callers
            ' see their previous state.
            AllowTotalForNonRecov = False
            AllocateToZeroRated = False

        Next

        For Each financialTransDetail In (From financialTransDetail1 In financialTransItem.Details _
                                        Where financialTransDetail1.GoodsVATIndicator = "G")

            ' The primary code's item is added before any second code's, so index 0 is always
            ' the primary.
            financialTransDetail.VatAmount = financialTransDetail.VATData(0).RoundCurrVatAmount

        Next


    End Sub

#End Region


End Class
