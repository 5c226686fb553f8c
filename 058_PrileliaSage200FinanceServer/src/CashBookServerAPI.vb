' Gives cash book screens their lookup lists (banks, currencies, cost centres, departments,
' nominal accounts, tax codes, project codes and analysis codes) by delegating to data-access
' objects. RegisterInstances maps each interface key to a shared instance in InstancesManager. The
' private properties resolve those keys the first time they are read and keep the result in a
' backing field. Each public lookup calls RegisterInstancesAndReset before touching a data-access
' object. Subclasses supply project items and may replace the price calculation.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core 
Imports Prilelia.Sage200.Finance.Server.ProjectAccounting
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types

Namespace Prilelia.Sage200.Finance.Server

    ''' <summary>
    ''' Base for the sales, purchase and nominal cash book APIs; it must be subclassed because
    ''' GetProjectItems has no body here.
    ''' </summary>
    Public MustInherit Class CashBookServerAPI
        Inherits BusinessServerAPI

        ''' <summary>
        ''' Backing fields hold instances resolved from InstancesManager; a field stays Nothing
        ''' until its property is first read.
        ''' </summary>
        Private _projectCodeSDAO As IProjectCodeSDAO
        Private _currencySDAO As ICurrencySDAO
        Private _bankSDAO As IBankSDAO
        Private _projectItemSDAO As IProjectItemSDAO
        Private _taxSDAO As TaxCodesAndTypesSDAO
        Private _nominalAccountSDAO As NominalLedger.INominalAccountSDAO


        ''' <summary>
        ''' The same lazy pattern is used by every data-access property below: resolve by string key
        ''' once, then return the cached field. IgnoreDataMember keeps these helpers out of the
        ''' serialized contract.
        ''' </summary>
        <IgnoreDataMember()>
        Public Property ProjectCodeSDAO As IProjectCodeSDAO
            Get
                If _projectCodeSDAO Is Nothing Then
                    _projectCodeSDAO = InstancesManager.Resolve(Of IProjectCodeSDAO)("IProjectCodeSDAO")
                End If
                Return _projectCodeSDAO
            End Get
            Set(ByVal Value As IProjectCodeSDAO)
                ' The setter lets a caller inject a project code source; once set, the getter
                ' returns it and never resolves from InstancesManager.
                _projectCodeSDAO = Value
            End Set
        End Property

        <IgnoreDataMember()>
        Protected ReadOnly Property ProjectItemSDAO As IProjectItemSDAO
            Get
                If _projectItemSDAO Is Nothing Then
                    _projectItemSDAO = InstancesManager.Resolve(Of IProjectItemSDAO)("IProjectItemSDAO")
                End If
                Return _projectItemSDAO
            End Get
        End Property
        <IgnoreDataMember()>
        Private ReadOnly Property CurrencySDAO As ICurrencySDAO
            Get
                If _currencySDAO Is Nothing Then
                    _currencySDAO = InstancesManager.Resolve(Of ICurrencySDAO)("ICurrencySDAO")
                End If
                Return _currencySDAO
            End Get
        End Property
        <IgnoreDataMember()>
        Private ReadOnly Property BankSDAO As IBankSDAO
            Get
                If _bankSDAO Is Nothing Then
                    _bankSDAO = InstancesManager.Resolve(Of IBankSDAO)("IBankSDAO")
                End If
                Return _bankSDAO
            End Get
        End Property
        <IgnoreDataMember()>
        Private ReadOnly Property TaxAndTypeCodesSDAO As TaxCodesAndTypesSDAO
            Get
                If _taxSDAO Is Nothing Then
                    _taxSDAO = InstancesManager.Resolve(Of TaxCodesAndTypesSDAO)("TaxCodesAndTypesSDAO")
                End If
                Return _taxSDAO
            End Get
        End Property
        <IgnoreDataMember()>
        Private ReadOnly Property NominalAccountSDAO As NominalLedger.INominalAccountSDAO
            Get
                If _nominalAccountSDAO Is Nothing Then
                    _nominalAccountSDAO = InstancesManager.Resolve(Of NominalLedger.INominalAccountSDAO)("INominalAccountSDAO")
                End If
                Return _nominalAccountSDAO
            End Get
        End Property

        ''' <summary>
        ''' Registers the base class's entries first, then this class's keys; the resolving
        ''' properties depend on these keys being present.
        ''' </summary>
        Public Overrides Sub RegisterInstances()
            MyBase.RegisterInstances()
            'register interfaces with instances manager
            InstancesManager.Register(Of IBankSDAO)("IBankSDAO", Global.Prilelia.Sage200.Finance.Server.BankSDAO.GetInstance)
            InstancesManager.Register(Of ICurrencySDAO)("ICurrencySDAO", Global.Prilelia.Sage200.Finance.Server.CurrencySDAO.GetInstance)
            InstancesManager.Register(Of IProjectCodeSDAO)("IProjectCodeSDAO", NominalLedger.ProjectCodeSDAO.GetInstance)
            InstancesManager.Register(Of TaxCodesAndTypesSDAO)("TaxCodesAndTypesSDAO", TaxCodesAndTypesSDAO.GetInstance)
            InstancesManager.Register(Of NominalLedger.INominalAccountSDAO)("INominalAccountSDAO", NominalLedger.NominalAccountSDAO.GetInstance)
            InstancesManager.Register(Of NominalLedger.INominalTransactionAnalysisSDAO)("INominalTransactionAnalysisSDAO", NominalLedger.NominalTransactionAnalysisSDAO.GetInstance)

            ' The IProjectCodeSDAO key is registered here a second time, now with the project
            ' accounting implementation.
            InstancesManager.Register(Of IProjectCodeSDAO)("IProjectCodeSDAO", ProjectAccounting.ProjectCodeSDAO.GetInstance)
            InstancesManager.Register(Of IProjectItemSDAO)("IProjectItemSDAO", ProjectAccounting.ProjectItemSDAO.GetInstance)
        End Sub

        ''' <summary>
        ''' Returns two fixed entries whose code and name are identical; nothing is read from Sage,
        ''' so no registration call is made.
        ''' </summary>
        Public Function GetCostRevenueTypes() As List(Of CodeAndNameDTO)
            Dim results As New List(Of CodeAndNameDTO)
            results.Add(New CodeAndNameDTO("COST", "COST"))
            results.Add(New CodeAndNameDTO("REVENUE", "REVENUE"))
            Return results
        End Function

        ''' <summary>
        ''' Overridable so a subclass can supply project codes from a different source.
        ''' </summary>
        Public Overridable Function GetProjectCodes() As List(Of ProjectCodeForBrowse)
            RegisterInstancesAndReset()
            Return ProjectCodeSDAO.GetProjectCodes()
        End Function

        Public Function GetBanks() As List(Of BankDTO)
            RegisterInstancesAndReset()
            Return BankSDAO.GetBanks
        End Function

        Public Function GetCostCentres() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            Return NominalAccountSDAO.GetCostCentres
        End Function

        Public Function GetDepartments() As List(Of CodeAndNameDTO)

            RegisterInstancesAndReset()
            Return NominalAccountSDAO.GetDepartments
        End Function
        Public Function GetNominalAccounts() As List(Of NominalAccountBrowseDTO)
            RegisterInstancesAndReset()
            Return NominalAccountSDAO.GetNominalAccounts
        End Function

        Public Function GetCurrencies() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()
            Return CurrencySDAO.GetCurrencies
        End Function

        ''' <summary>
        ''' Same result as GetTaxCodes: an empty filter is passed, so the full tax code list is
        ''' requested.
        ''' </summary>
        Public Function TaxCodes() As List(Of TaxCodeDTO)
            RegisterInstancesAndReset()
            Return TaxAndTypeCodesSDAO.TaxCodes(TaxCodeFilter.Empty)

        End Function
        Public Function GetTaxCodes() As List(Of TaxCodeDTO)
            RegisterInstancesAndReset()
            Return TaxAndTypeCodesSDAO.TaxCodes(TaxCodeFilter.Empty)
        End Function
        ''' <summary>
        ''' Copies only Code and Rate from the Sage tax code into the DTO; other fields of the DTO
        ''' keep their defaults.
        ''' </summary>
        Public Function GetTaxCode(ByVal code As String) As TaxCodeDTO
            RegisterInstancesAndReset()
            Dim dto As New TaxCodeDTO
            Dim info As Sage.Accounting.TaxModule.TaxCode = TaxAndTypeCodesSDAO.GetTaxCode(code)
            dto.Code = info.Code
            dto.Rate = info.Rate
            info = Nothing
            Return dto
        End Function
        Public Function GetTransactionAnalysisCodes() As List(Of CodeAndNameDTO)
            RegisterInstancesAndReset()

            ' Queries Sage directly rather than going through a registered data-access object.
            Dim list As Sage.Accounting.NominalLedger.NominalTransactionAnalysisCodes = Sage.Accounting.NominalLedger.NominalTransactionAnalysisCodesFactory.Factory.CreateNew()
            ' Only analysis codes whose Active flag equals True are returned by the Find below.
            list.Query.Filters.Add(New Sage.ObjectStore.Filter("Active", Sage.Common.Data.FilterOperator.Equal, True))
            list.Query.Find()
            ' Each Sage code becomes a pair of code and description, in the order the query
            ' returned them.
            Return (From t As Sage.Accounting.NominalLedger.NominalTransactionAnalysisCode In list Select New CodeAndNameDTO(t.Code, t.Description)).ToList

        End Function
        ''' <summary>
        ''' To be overriden by the specific CashBookAPI (Sales, purchase or nominal)
        ''' </summary>
        ''' <param name="batchDTO"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function CalculatePrices(batchDTO As IMainBusinessObject) As IMainBusinessObject
            ' The base returns Nothing, so a subclass that does not override this hands Nothing
            ' back to its caller.
            Return Nothing
        End Function

        ''' <summary>
        ''' When asCostOrRevenue is omitted it is True.
        ''' </summary>
        Public MustOverride Function GetProjectItems(projectCode As String, Optional asCostOrRevenue As Boolean = True) As List(Of Types.ProjectItemForBrowse)
    End Class
End Namespace
