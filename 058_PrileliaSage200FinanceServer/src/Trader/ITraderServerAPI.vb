Imports Prilelia.Sage200.Server.Types.Interfaces
Imports Sage.Accounting.TradeLedger
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.DTO.Base
Namespace Prilelia.Sage200.Finance.Server.Trader
  ''' <summary>
  ''' Server functions for Trader Entry (i.e. Transactions) operations
  ''' </summary>
  Public Interface ITraderServerAPI
    Inherits IReset

#Region "Data"
    ''' <summary>
    ''' Returns analysis codes based on column specified by index
    ''' </summary>
    ''' <param name="index">Specifies which column to use from where to get available analysis codes</param>
    Function GetAnalysisCodes(ByVal index As Short) As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Roles
    ''' </summary>
    Function GetRoles() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Tax codes
    ''' </summary>
    Function GetTaxCodes() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Traders
    ''' </summary>
    Function GetTraders(activeStatus As Boolean) As List(Of TraderForBrowseDTO)

    ''' <summary>
    ''' Returns generated value for account reference for the trader.
    ''' </summary>
    Function GenerateAccountReference(trader As Sage.Accounting.TradeLedger.Trader) As Boolean

    ''' <summary>
    ''' Downloads traders for transaction processing
    ''' </summary>
    ''' <param name="codes">The selected list of traders needing processing</param>
    Function Downloads(ByVal codes As List(Of String)) As IEnumerable(Of TraderDTO)

    ''' <summary>
    ''' Returns Trader Analysis Code labels in Sage 200
    ''' </summary>
    Function GetAnalysisCodeLabels() As List(Of AnalysisCodeMappingDTO)

    ''' <summary>
    ''' Returns Account Types
    ''' </summary>
    Function GetAccountTypes() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Cost Centres
    ''' </summary>
    Function GetCostCentres() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Countries
    ''' </summary>
    Function GetCountries() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Credit Bureau
    ''' </summary>
    Function GetCreditBureau() As List(Of BureauDTO)

    ''' <summary>
    ''' Returns Credit Position
    ''' </summary>
    Function GetCreditPosition() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Currencies
    ''' </summary>
    Function GetCurrencies() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Departments
    ''' </summary>
    Function GetDepartments() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Nominal Codes
    ''' </summary>
    Function GetNominalCodes() As List(Of NominalAccountBrowseDTO)

    ''' <summary>
    ''' Returns Order Priorities
    ''' </summary>
    Function GetOrderPriorities() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Payment Terms
    ''' </summary>
    Function GetPaymentTerms() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns Salutations
    ''' </summary>
    Function GetSalutations() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Deletes the traders with the given codes. The outcome comes back as a ResultList rather than
    ''' a single flag.
    ''' </summary>
    Function Delete(traders As List(Of String)) As ResultList

    ''' <summary>
    ''' Returns the active status choices as code and name pairs, in the same shape as the other
    ''' lookup lists here.
    ''' </summary>
    Function GetActiveStatus() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Returns True when a trader's status may be amended. Check it before offering a status
    ''' change.
    ''' </summary>
    Function CanStatusAmend() As Boolean

    ''' <summary>
    ''' Performs a browse query on requested Trader fields, and returns results within a List of  List of strings.
    ''' </summary>
    ''' <param name="activeStatus">Identifies which to search on, active or inactive traders <see cref="Sage.Accounting.TradeLedger.Trader.InactiveAccount"/></param>
    ''' <param name="fields">IEnumerable of <see cref="String"/> of Requested Fields.</param>
    Function GetTradersByFields(activeStatus As Boolean, fields As IEnumerable(Of String)) As List(Of List(Of String))
#End Region

  End Interface
End Namespace
