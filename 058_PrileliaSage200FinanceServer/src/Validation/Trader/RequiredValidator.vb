' Checks an incoming trader DTO and applies it to a Sage trader account. It finds or creates the
' account, enforces add and amend access, then copies the name, on-hold flag, status, currency,
' reference and short name, recording errors as messages. GetTrader chooses between lookup and
' creation through the abstract FindTrader and CreateNewTrader, which subclasses supply.
' InternalValidate then changes that account and stores it in the DTO's SageObject. Service
' dependencies are resolved by name on first use and cached in backing fields. An account that
' ends up on hold skips the currency, reference and short-name steps.
Imports Prilelia.Sage200.Common.ErrorHandling
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Server.InstancesManager
Imports Prilelia.Sage200.Finance.Server.Core
Imports Prilelia.Sage200.Finance.Server.Trader
Imports Prilelia.Sage200.Finance.Server.Types
Imports Sage.Accounting.SystemManager
Imports Sage.Accounting.TradeLedger
Imports Sage.Accounting.Common
Imports Sage.Common.DataAccess
Imports Sage.Accounting.SalesLedger

Namespace Prilelia.Sage200.Finance.Server.Validation.Trader
Public MustInherit Class RequiredValidator
    Inherits DTOValidatorBase(Of TraderDTO)

#Region "Properties"

    Private _traderServerApi As ITraderServerAPI
    ''' <summary>
    ''' Resolved under the name "TraderServerAPI" on first read and cached; with no setter, the
    ''' resolver is its only source.
    ''' </summary>
    Public ReadOnly Property TraderServerAPI As ITraderServerAPI
        Get
            If _traderServerApi Is Nothing Then _traderServerApi = Resolve(Of ITraderServerAPI)("TraderServerAPI")
            Return _traderServerApi
        End Get
    End Property

    Private _currencySDAO As ICurrencySDAO
    ''' <summary>
    ''' A value set beforehand is used as is; setting Nothing makes the next read resolve it again.
    ''' </summary>
    Public Property CurrencySDAO As ICurrencySDAO
        Get
            If _currencySDAO Is Nothing Then _currencySDAO = Resolve(Of ICurrencySDAO)("ICurrencySDAO")
            Return _currencySDAO
        End Get
        Set(value As ICurrencySDAO)
            _currencySDAO = value
        End Set
    End Property

    Private _systemKeyDao As ISystemKeyDAO
    Public Property SystemKeyDAO As ISystemKeyDAO
        Get
            If _systemKeyDao Is Nothing Then _systemKeyDao = Resolve(Of ISystemKeyDAO)("SystemKeyDAO")
            Return _systemKeyDao
        End Get
        Set(value As ISystemKeyDAO)
            _systemKeyDao = value
        End Set
    End Property

    Private _ExternalIdKey As String = String.Empty
    ''' <summary>
    ''' The base value is an empty string unless a subclass overrides the property.
    ''' </summary>
    Protected ReadOnly Overridable Property ExternalIdKey As String
        Get
            Return _ExternalIdKey
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns False as soon as a blocking error is found, but a blank name on a new account only
    ''' clears IsValid, so a currency error can still be reported alongside it; access failures are
    ''' thrown rather than added as messages.
    ''' </summary>
    Protected Overrides Function InternalValidate(objectToValidate As TraderDTO) As Boolean

        Dim IsValid As Boolean = True

        Dim Account As Sage.Accounting.TradeLedger.Trader = GetTrader(objectToValidate)

        ' GetTrader returns Nothing after adding its blank-reference message.
        If (Account Is Nothing) Then
            Return False
        End If

        If (Account.IsNew AndAlso Not (ModuleAccessCheck.CanAdd)) Then
            Throw New Exception(String.Format("Access denied to add new account {0}", objectToValidate.AccountReference))
        End If

        ' Amend permission is required for new accounts as well as existing ones.
        If Not ModuleAccessCheck.CanAmend() Then
            Throw New Exception(String.Format("Access denied to amend account {0}", objectToValidate.AccountReference))
        End If

        ' OnHold is checked for Nothing first, so the equality holds only when the DTO asks for
        ' True on an account already on hold; SageObject is still set so the account stays
        ' reachable from the DTO.
        If objectToValidate.OnHold IsNot Nothing AndAlso Account.OnHold Then
            If Account.OnHold = objectToValidate.OnHold Then
                AddMessage("RequiredValidator.AccountOnHoldError", objectToValidate.Code)
                objectToValidate.SageObject = Account
                Return False
            End If
        End If

        ' Blank is an error only for a new account; an existing account keeps its stored name.
        If String.IsNullOrEmpty(objectToValidate.Name) Then
            If (Account.IsNew) Then
                AddMessage("CompanyValidator.BlankName")
                IsValid = False
            End If
        Else
            Account.Name = objectToValidate.Name.TrimEnd()
        End If

        objectToValidate.SageObject = Account

        If (objectToValidate.OnHold IsNot Nothing) Then
            If Account.OnHold <> objectToValidate.OnHold.Value Then
                'If we are creating a brand new Trader then we cannot set OnHold to Yes.
                'Sage forces the Trader to validate first at which point the indication 
                'of HoldStatus is set. We need to alert the user of the error early.
                If (Account.IsNew AndAlso objectToValidate.OnHold.Value) Then
                    AddMessage("NewAccountOnHold")
                    Return False
                End If
                Account.OnHold = objectToValidate.OnHold.Value
            End If
        End If

        'Sage Trading Account
        If (SageVersionProvider.SageVersion > 19) Then
            ' Lacking the right to amend status throws an exception instead of adding a message,
            ' but only when a status or reason is supplied.
            If (CheckActiveStatus()) Then
                ' A Nothing reason leaves StatusReason untouched, while an empty string clears it.
                If (objectToValidate.Reason IsNot Nothing) Then
                    If Account.TradingAccount.Fields("StatusReason").Value.ToString <> objectToValidate.Reason.TrimEnd Then
                        Account.TradingAccount.Fields("StatusReason").Value = objectToValidate.Reason.TrimEnd()
                    End If
                End If
                If Not String.IsNullOrWhiteSpace(objectToValidate.ActiveStatus) Then
                    ' Only trailing spaces are trimmed before upper-casing, so "hidden " becomes
                    ' HIDDEN and maps to key 1, and ACTIVE maps to 0; any other text is rejected
                    ' with a message.
                    Dim _status = objectToValidate.ActiveStatus.TrimEnd().ToUpper()
                    If (_status <> "ACTIVE" AndAlso _status <> "HIDDEN") Then
                        AddMessage("InvalidActiveStatus", objectToValidate.Code, objectToValidate.ActiveStatus)
                        Return False
                    Else
                        ' If status is different from what is to be, set the new status
                        If (CType(Account.TradingAccount.Fields("SYSAccountStatusDbKey").Value, Short) <> If(_status = "ACTIVE", 0, 1)) Then
                            Account.TradingAccount.Fields("SYSAccountStatusDbKey").Value = If(_status = "ACTIVE", 0, 1)
                        End If
                    End If
                End If
            ElseIf (objectToValidate.Reason IsNot Nothing) OrElse Not String.IsNullOrWhiteSpace(objectToValidate.ActiveStatus) Then
                Throw New Exception(String.Format("Access denied to amend account {0} status.", objectToValidate.AccountReference))
            End If
        End If

        ' Whether the account was already on hold or was just put on hold above, this returns with
        ' any earlier name error and skips currency, reference and short name.
        If Account.OnHold Then Return IsValid

        If Not SetCurrency(Account, objectToValidate) Then
            IsValid = False
        End If

        If Not IsValid Then
            Return IsValid
        End If

        ' The DTO reference is copied only onto a new account that has no reference yet, and only
        ' when AutoGenerateReference is True and a reference was supplied; GetTrader has already
        ' searched for it without finding it.
        If (String.IsNullOrWhiteSpace(Account.Reference)) AndAlso (Account.IsNew) Then
            If objectToValidate.TraderBaseDTO.AutoGenerateReference.GetValueOrDefault(False) AndAlso (Not String.IsNullOrWhiteSpace(objectToValidate.AccountReference)) Then
                Account.Reference = (objectToValidate.AccountReference.TrimEnd)
            End If
        End If

        ' A Nothing short name keeps the current value, while an empty string overwrites it.
        If (objectToValidate.ShortName IsNot Nothing) Then
            Account.ShortName = objectToValidate.ShortName.TrimEnd
        End If

        Return IsValid
    End Function

    ''' <summary>
    ''' Gates the status and reason changes in InternalValidate; without this right, supplying
    ''' either throws.
    ''' </summary>
    Protected Function CheckActiveStatus() As Boolean
        Return (TraderServerApi.CanStatusAmend())
    End Function

    ''' <summary>
    ''' With an empty reference and AutoGenerateReference on, the reference becomes "" and a new
    ''' trader is created. Otherwise an empty reference is allowed only when the sales ledger's
    ''' GenerateAccountReference setting is on. dto.IsNew records whether the trader was found or
    ''' created.
    ''' </summary>
    Protected Overridable Function GetTrader(dto As TraderDTO) As Sage.Accounting.TradeLedger.Trader
        Dim Account As Sage.Accounting.TradeLedger.Trader = Nothing

        If (String.IsNullOrEmpty(dto.AccountReference)) Then
            If (dto.TraderBaseDTO.AutoGenerateReference.GetValueOrDefault(False)) Then
                dto.AccountReference = "" 'This will be autogenerated by sage
            ElseIf Not SalesLedgerFactory.Factory.Fetch.GenerateAccountReference Then
                AddMessage("CompanyValidator.BlankAccountReference")
                Return Nothing
            End If

        End If

        If (Account Is Nothing) Then

            ' A whitespace-only reference skips the lookup and leads to a new trader.
            If (Not String.IsNullOrWhiteSpace(dto.AccountReference)) Then Account = FindTrader(dto.AccountReference)

            If (Account Is Nothing) Then
                Account = CreateNewTrader()
                dto.IsNew = True
            Else
                dto.IsNew = False
            End If

        End If

        Return Account
    End Function

    Private Function FindFinancialCurrency(code As String) As FinancialCurrency
        Return CurrencySDAO.GetFinancialCurrency(code)
    End Function

    ''' <summary>
    ''' An empty currency succeeds and leaves the account unchanged. When the currency cannot be
    ''' edited, a matching ISO code passes without any assignment and a different one fails.
    ''' Otherwise the trimmed code must resolve to a FinancialCurrency, which is then assigned.
    ''' </summary>
    Private Function SetCurrency(trader As Sage.Accounting.TradeLedger.Trader, traderDto As TraderDTO) As Boolean

        If (Not String.IsNullOrEmpty(traderDto.Currency)) Then

            If (Not trader.TradingAccount.IsCurrencyEditable) Then
                If trader.TradingAccount.Currency.CurrencyISOCode.Code <> traderDto.Currency Then
                    AddMessage("CompanyValidator.CannotEditCurrency", traderDto.Currency)
                    Return False
                Else
                    Return True
                End If
            End If

            Dim c As FinancialCurrency = FindFinancialCurrency(traderDto.Currency.Trim())

            If (c Is Nothing) Then
                AddMessage("CompanyValidator.InvalidCurrency", traderDto.Currency)
                Return False
            Else
                trader.TradingAccount.Currency = c
            End If

        End If
        Return True

    End Function

#End Region

#Region "Abstract methods"

    ''' <summary>
    ''' GetTrader treats a Nothing result as "not found" and then calls CreateNewTrader.
    ''' </summary>
    Protected MustOverride Function FindTrader(accountReference As String) As Sage.Accounting.TradeLedger.Trader

    Protected MustOverride Function CreateNewTrader() As Sage.Accounting.TradeLedger.Trader

#End Region

End Class
End Namespace
