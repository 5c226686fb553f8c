' Validates a trader cash receipt and, when it passes, builds and saves the matching
' TradingBankInstrument. InternalValidate first decides from the DTO whether it carries receipt
' data at all. If it does not, the item is treated as allocations only and passes without touching
' the cash book. Otherwise a fixed chain runs: bank, trader, date and references, currency,
' amounts, bank charges, a duplicate reference check, then instrument validation and update.
' Derived classes supply the instrument, the trader lookup, the duplicate-check query parts,
' exchange-rate handling and message names. Several steps write defaults back into the DTO so the
' caller sees the values used.
Imports Prilelia.Sage200.Finance.Server.NominalLedger
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Validation
Imports Sage.Accounting.Common
Imports Sage.Accounting.SystemManager
Imports Sage.Accounting.TradeLedger
Imports Sage.Common.Data
Imports Sage.Common.Helper
Imports Sage.ObjectStore
Imports Sage.Accounting.CashBook
Imports Sage.Accounting.Exceptions
Imports Sage.Accounting.Exceptions.Common
Imports Prilelia.Sage200.Finance.Server
Imports Prilelia.Sage200.Finance.Server.Validation.Ledger

Namespace Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
   Public MustInherit Class ReceiptRequiredValidator(Of T As TraderAllocationDTO)
      Inherits DTOWarningValidator(Of T)

#Region "Private Properties"

      ''' <summary>
      ''' Filled lazily by the property below from InstancesManager unless the setter supplied a
      ''' value first.
      ''' </summary>
      Private _nominalAccountSDAO As INominalAccountSDAO
      Private _currencySDAO As ICurrencySDAO

#End Region

      ''' <summary>
      ''' Resolved by the name "INominalAccountSDAO" on first read. Assigning replaces the cached
      ''' instance, and assigning Nothing makes the next read resolve again; CurrencySDAO below
      ''' works the same way.
      ''' </summary>
      Public Property NominalAccountSDAO() As Server.NominalLedger.INominalAccountSDAO
         Get
            If _nominalAccountSDAO Is Nothing Then
               _nominalAccountSDAO = InstancesManager.Resolve(Of Server.NominalLedger.INominalAccountSDAO)("INominalAccountSDAO")
            End If
            Return _nominalAccountSDAO
         End Get
         Set(ByVal value As Server.NominalLedger.INominalAccountSDAO)
            _nominalAccountSDAO = value
         End Set
      End Property

      Public Property CurrencySDAO() As ICurrencySDAO
         Get
            If _currencySDAO Is Nothing Then
               _currencySDAO = InstancesManager.Resolve(Of ICurrencySDAO)("ICurrencySDAO")
            End If
            Return _currencySDAO
         End Get
         Set(ByVal value As ICurrencySDAO)
            _currencySDAO = value
         End Set
      End Property

      ''' <summary>
      ''' Every failing branch adds a message and jumps to ValidationDone, so there is a single
      ''' return. Example: bank code "B1", blank account and amount 100 give Item1 False with
      ''' ["AccountCodeRequired"], and that message fails the item. A DTO with only an account gives
      ''' Item1 True, so its BankCodeRequired and CashAmountRequired entries are dropped and it
      ''' passes as allocations only.
      ''' </summary>
      Protected Overrides Function InternalValidate(ByVal cashItem As T) As Boolean
         Dim isValid As Boolean
         Dim cashItemRequired = CheckCashItemRequiredData(cashItem)
         ' Only the first collected message is reported, even when several fields are missing.
         If cashItemRequired.Item1 = False AndAlso cashItemRequired.Item2.Count > 0 Then
            AddMessage(cashItemRequired.Item2(0))
            isValid = False
         Else
            cashItem.AllocationsOnly = cashItemRequired.Item1
            ' Used further down when populating the Allocation details
            If ModuleAccessCheck.CanAdd = False Then Throw New Exception("Access denied. Cannot allocate.")


            ' The access check above throws instead of adding a message and runs before this
            ' branch, so even allocations-only items fail without add rights.
            If cashItem.AllocationsOnly Then
               isValid = True
            Else
               Dim tradingBankInstrument As TradingBankInstrument = CreateReceiptInstrument()
               ' Receipts need the cash book module; when it is disabled the item fails with
               ' CashBookNotEnabled.
               If (CashBookModuleFactory.Factory.Fetch.Enabled) Then

                  If (Not SetBankReceiptBank(cashItem.BankDTO.BankCode, tradingBankInstrument)) Then
                     AddMessage("InvalidBankCode", cashItem.BankDTO.BankCode)
                     isValid = False
                     GoTo ValidationDone
                  End If
                  ' Both flags are set before the trader is assigned, so they are already in place
                  ' when the trader assignment and the later Validate run.
                  tradingBankInstrument.SuppressExceedsCreditLimitException = True
                  tradingBankInstrument.NoTransactionsWarningProcessed = True
                  If (Not SetBankReceiptTrader(cashItem.Account, tradingBankInstrument)) Then
                     AddMessage("InvalidTrader", cashItem.Account)
                     isValid = False
                     GoTo ValidationDone
                  End If
                  ' Must precede the currency step and the duplicate check. It fills a missing
                  ' CashDate and copies the date and references onto the instrument.
                  SetBankInstrumentDetails(cashItem, tradingBankInstrument)

                  ' Runs after the trader is set because it reads the trader's currency.
                  If (Not ValidateAndPopulateCurrency(tradingBankInstrument, cashItem)) Then
                     isValid = False
                     GoTo ValidationDone
                  End If

                  'Validate InvoiceDTO Values
                  If cashItem.CashAmount.HasValue Then
                     ' CheckCashItemRequiredData has already failed any item without a non-zero
                     ' amount, so only sign and precision are checked here.
                     If cashItem.CashAmount.Value < 0 Then
                        AddMessage("NegativeValueNotAllowed")
                        isValid = False
                        GoTo ValidationDone
                     ElseIf IsMoreThan2DecimalPlaces(cashItem.CashAmount.Value) Then
                        ' More than two decimals is a warning. If it is ignored, the amount is
                        ' rounded and written back, e.g. 10.123 becomes 10.12; otherwise the item
                        ' fails.
                        If Not IgnoreWarning(cashItem, "MoreThanTwoDecimalsNotAllowed") Then
                           isValid = False
                           GoTo ValidationDone
                        Else
                           cashItem.CashAmount = Convert.ToDouble(CDec(NumberHelper.Round(cashItem.CashAmount.Value, 2)))
                        End If

                     End If
                  End If

                  tradingBankInstrument.NetValue = Convert.ToDecimal(cashItem.CashAmount.Value)
                  If cashItem.SettlementDiscount.HasValue Then
                     ' A zero discount is skipped. Any other value is rounded to two places
                     ' without a warning, unlike the cash amount.
                     If (cashItem.SettlementDiscount.Value) <> 0 Then
                        tradingBankInstrument.DiscountValue = CDec(NumberHelper.Round(cashItem.SettlementDiscount.Value, 2))
                     End If
                  End If

                  ' A bad charge line fails the whole item, but AddBankCharges still processes the
                  ' remaining lines first.
                  If (Not AddBankCharges(tradingBankInstrument, cashItem)) Then
                     isValid = False
                     GoTo ValidationDone
                  End If

                  ' SetBankInstrumentDetails has already filled CashDate, so this runs for every
                  ' receipt reaching here. A matching posted settlement for this trader on that
                  ' day raises the derived class's duplicate warning, which the caller may ignore.
                  If cashItem.CashDate.HasValue Then
                     If IsReferenceExist(tradingBankInstrument.Trader.TradingAccountID, cashItem.Reference, cashItem.CashDate.Value) Then
                        If Not IgnoreWarning(cashItem, DuplicateEntryMessage, cashItem.Reference, cashItem.Account) Then
                           isValid = False
                           GoTo ValidationDone
                        End If
                     End If
                  End If

                  ' Attached before Validate and Update, so the DTO keeps the instrument even when
                  ' they throw.
                  cashItem.SageObject = tradingBankInstrument
                  ' Only SageAccountingException becomes a Generic message; other exceptions
                  ' propagate to the caller.
                  Try
                     tradingBankInstrument.Validate()
                     tradingBankInstrument.Update()

                  Catch ex As SageAccountingException
                     AddMessage("Generic", ex.Message)
                     isValid = False
                     GoTo ValidationDone
                  End Try
               Else
                  AddMessage("CashBookNotEnabled")
                  isValid = False
                  GoTo ValidationDone
               End If
               isValid = True
            End If
         End If
ValidationDone:
         Return isValid
      End Function

      ''' <summary>
      ''' Compares the value with itself rounded to two places. For example, 12.345 differs from its
      ''' rounded form and gives True, while 12.34 gives False.
      ''' </summary>
      Function IsMoreThan2DecimalPlaces(ByVal value As Double) As Boolean
         Return value - NumberHelper.Round(value, 2) <> 0
      End Function

      ''' <summary>
      ''' Turns each charge line with a positive amount and a nominal account reference into a
      ''' nominal analysis item; other lines are skipped silently. The first accepted line reuses
      ''' the instrument's existing item 0, so the instrument must already hold one, and later lines
      ''' add new items. Example: charges 5, 0 and 3 give item 0 with 5 and one new item with 3.
      ''' </summary>
      Private Function AddBankCharges(ByVal tradingBankInstrument As TradingBankInstrument, ByVal copyFrom As T) As Boolean
         Dim isValid As Boolean = True
         Dim firstBankCharge As Boolean = True
         For Each bankChargeEntry As BankChargeDTO In copyFrom.BankCharges
            If bankChargeEntry.Charges.HasValue Then
               If bankChargeEntry.Charges.Value > 0 AndAlso Not String.IsNullOrWhiteSpace(bankChargeEntry.AccountReference) Then

                  ' Blank cost centre and department become empty strings, written back to the
                  ' DTO, before the nominal lookup.
                  If String.IsNullOrWhiteSpace(bankChargeEntry.CostCentre) Then
                     bankChargeEntry.CostCentre = String.Empty
                  End If
                  If String.IsNullOrWhiteSpace(bankChargeEntry.Department) Then
                     bankChargeEntry.Department = String.Empty
                  End If

                  Dim nominalSpecification = NominalAccountSDAO.GetNominalSpecification(bankChargeEntry.AccountReference, bankChargeEntry.CostCentre, bankChargeEntry.Department)
                  ' An unknown specification marks the result False, but the loop continues.
                  ' Several such messages can therefore be added, and item 0 stays free for the
                  ' next valid line.
                  If nominalSpecification Is Nothing Then
                     AddMessage("InvalidNominalSpecification")
                     isValid = False
                  Else
                     Dim nominalItem As NominalAnalysisItem
                     If firstBankCharge Then
                        nominalItem = tradingBankInstrument.NominalAnalysisItems(0)
                        firstBankCharge = False
                     Else
                        nominalItem = tradingBankInstrument.NominalAnalysisItems.AddNew()
                     End If
                     If String.IsNullOrWhiteSpace(bankChargeEntry.Narrative) = False Then
                        nominalItem.Narrative = bankChargeEntry.Narrative
                     End If
                     nominalItem.Amount = CDec(bankChargeEntry.Charges.Value)
                     nominalItem.NominalSpecification = nominalSpecification
                  End If

               End If
            End If
         Next

         Return isValid
      End Function

      ''' <summary>
      ''' Item1 starts True and turns False once any receipt field is present: a bank code, a
      ''' non-zero amount or a reference. Item2 names the missing bank code, account and amount, but
      ''' the caller only uses it when Item1 is False. A zero amount counts as missing.
      ''' </summary>
      Private Function CheckCashItemRequiredData(ByVal objectToValidate As TraderAllocationDTO) As (Boolean, List(Of String))

         Dim cashItemRequired = (True, New List(Of String)())

         If String.IsNullOrEmpty(objectToValidate.BankDTO.BankCode) Then
            cashItemRequired.Item2.Add("BankCodeRequired")
         Else
            cashItemRequired.Item1 = False
         End If

         If String.IsNullOrEmpty(objectToValidate.Account) Then
            cashItemRequired.Item2.Add("AccountCodeRequired")
         End If

         If Not objectToValidate.CashAmount.HasValue OrElse objectToValidate.CashAmount = 0 Then
            cashItemRequired.Item2.Add("CashAmountRequired")
         Else
            cashItemRequired.Item1 = False
         End If

         ' A reference alone forces the receipt path. With no bank code or amount, those missing
         ' messages then fail the item.
         If Not String.IsNullOrEmpty(objectToValidate.Reference) Then
            cashItemRequired.Item1 = False
         End If

         Return cashItemRequired
      End Function

      ''' <summary>
      ''' Takes the first bank whose Reference equals the code. When there is no match, the
      ''' instrument's bank is left unchanged and the method returns False.
      ''' </summary>
      Private Function SetBankReceiptBank(ByVal bankCode As String, ByVal tradingBankInstrument As TradingBankInstrument) As Boolean
         Dim validBankCode As Boolean
         Dim banks As Banks = BanksFactory.Factory.CreateNew
         banks.Query.Filters.Add(New Filter("Reference", bankCode))
         banks.Find()
         If banks.First IsNot Nothing Then
            tradingBankInstrument.Bank = banks.First
            validBankCode = True
         Else
            validBankCode = False

         End If
         Return validBankCode
      End Function

      Private Function SetBankReceiptTrader(ByVal account As String, ByVal tradingBankInstrument As TradingBankInstrument) As Boolean
         Dim validTraderAccount As Boolean
         Dim traderObject As Trader = FindTrader(account)

         If Not traderObject Is Nothing Then
            tradingBankInstrument.Trader = traderObject
            validTraderAccount = True
         Else
            validTraderAccount = False
         End If
         Return validTraderAccount
      End Function

      Private Sub SetBankInstrumentDetails(ByVal objectToValidate As TraderAllocationDTO, ByVal tradingBankInstrument As TradingBankInstrument)

         ' The defaulted date from DateTimeProvider.Now is written back to the DTO, so later steps
         ' and the caller use the same value.
         If Not objectToValidate.CashDate.HasValue Then
            objectToValidate.CashDate = Me.DateTimeProvider.Now
         End If
         tradingBankInstrument.InstrumentDate = objectToValidate.CashDate.Value
         tradingBankInstrument.InstrumentNo = objectToValidate.Reference
         tradingBankInstrument.SecondReferenceNo = objectToValidate.SecondReference

      End Sub


      ''' <summary>
      ''' True when any posted settlement matches the derived trader filter, the reference as
      ''' instrument number, and the date part of instrumentDate. Clearing first leaves only these
      ''' four filters on the collection from GetEntries.
      ''' </summary>
      Private Function IsReferenceExist(ByVal account As DbKey, ByVal reference As String, ByVal instrumentDate As DateTime) As Boolean
         Dim entries As PostedTradingAccountEntries = GetEntries()
         entries.Query.Filters.Clear()
         entries.Query.Filters.Add(New Filter("InstrumentDate", instrumentDate.Date))
         entries.Query.Filters.Add(New Filter("InstrumentNo", reference))
         entries.Query.Filters.Add(New Filter("EntryType", Sage.Accounting.TradingAccountEntryTypeEnum.PostedSettlement))
         entries.Query.Filters.Add(GetTraderFilterForAccount(account))

         entries.Find()

         Return Not entries.First Is Nothing 'Must exist to return true
      End Function


      ''' <summary>
      ''' Nothing changes when the instrument's cheque currency is base or already has the DTO's ISO
      ''' code. In those cases a DTO exchange rate or trader cheque value is not applied.
      ''' </summary>
      Private Function ValidateAndPopulateCurrency(ByVal tradingBankInstrument As TradingBankInstrument, ByVal cashItem As T) As Boolean

         Dim tradingBankHasBaseCurrency As Boolean = tradingBankInstrument.TraderCurrency.ThisIsBaseCurrency
         ' A blank cheque currency defaults to the trader currency ISO code, but only for a non-base
         ' trader currency.
         If (String.IsNullOrWhiteSpace(cashItem.ChequeCurrency) AndAlso tradingBankHasBaseCurrency = False) Then
            cashItem.ChequeCurrency = tradingBankInstrument.TraderCurrency.CurrencyISOCode.Code
         End If

         If tradingBankInstrument.ChequeCurrency.ThisIsBaseCurrency Then
            'Don't do anything
         Else
            If (tradingBankInstrument.ChequeCurrency.CurrencyISOCode.Code <> cashItem.ChequeCurrency) Then
               ' The found currency replaces the instrument's cheque currency before any rate is
               ' read, so the rates below refer to it.
               Dim currency As FinancialCurrency = CurrencySDAO.GetFinancialCurrency(cashItem.ChequeCurrency)
               ' get the currency
               If (currency Is Nothing) Then
                  AddMessage("InvalidFinancialCurrency")
                  Return False
               Else
                  tradingBankInstrument.ChequeCurrency = currency
                  'Check that the currency rate has been provided
                  If (Not cashItem.ExchangeRate.HasValue) Then
                     ' A missing rate is filled from the instrument so the caller sees the rate
                     ' used. A supplied rate goes to the derived class, and a rejected rate fails
                     ' validation.
                     cashItem.ExchangeRate = tradingBankInstrument.ChequeToAccountCurrencyRate.ExchangeRate
                  Else
                     If (Not SetBankInstrumentExchangeRate(tradingBankInstrument, cashItem)) Then
                        Return False
                     End If
                  End If
                  ' The item still fails, but the caller receives a suggested value taken from the
                  ' instrument's document-to-account rate alongside the message.
                  If (Not cashItem.TraderChequeValue.HasValue) Then
                     cashItem.TraderChequeValue = tradingBankInstrument.DocumentToAccountCurrencyRate.CurrencyFromRate
                     AddMessage("TraderChequeCurrencyRequired")
                     Return False
                  Else
                     ' A supplied zero is accepted but not copied, leaving the instrument's own
                     ' value in place.
                     If cashItem.TraderChequeValue.HasValue AndAlso cashItem.TraderChequeValue.Value <> 0 Then
                        tradingBankInstrument.TraderChequeValue = cashItem.TraderChequeValue.Value
                     End If
                  End If

               End If
            End If
         End If

         Return True

      End Function

      ' abstract methods to be implemented in derived classes
      Protected MustOverride Function CreateReceiptInstrument() As TradingBankInstrument

      ''' <summary>
      ''' Called only when the DTO supplies a rate and the cheque currency was changed. This base
      ''' class adds no message of its own when it returns False.
      ''' </summary>
      Protected MustOverride Function SetBankInstrumentExchangeRate(ByVal tradingBankInstrument As TradingBankInstrument, ByVal copyFrom As T) As Boolean

      Protected MustOverride Function FindTrader(ByVal account As String) As Trader

      ''' <summary>
      ''' GetEntries supplies the collection that IsReferenceExist searches after clearing its
      ''' filters. GetTraderFilterForAccount below adds the trader condition for the account key.
      ''' </summary>
      Protected MustOverride Function GetEntries() As PostedTradingAccountEntries

      Protected MustOverride Function GetTraderFilterForAccount(ByVal accont As DbKey) As Filter

      Protected MustOverride ReadOnly Property RequiredReferenceMessage() As String

      ''' <summary>
      ''' Message name for the duplicate reference warning, given the reference and account as
      ''' parameters.
      ''' </summary>
      Protected MustOverride ReadOnly Property DuplicateEntryMessage() As String
   End Class
End Namespace
