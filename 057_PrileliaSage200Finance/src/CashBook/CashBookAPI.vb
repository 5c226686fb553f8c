' Provides the cash book lookups (project codes and items, cost and revenue types, banks, cost
' centres, departments, nominal accounts, currencies, tax and analysis codes), price calculation
' and cash book printing for a concrete bank entry type. Each data method checks
' SageDetailsProvider.IsSageOnline, then either calls CashBookServerAPI directly or passes the
' server, the method name and its arguments through GetPortalObject().CallMethod. Derived classes
' choose the server object and the ModuleType, and ModuleType filters the printed report.
' PrintCashBook works apart from that dispatch and builds a Sage report locally.
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports Prilelia.Sage200.Core
Imports Prilelia.Sage200.Finance.Server
Imports Sage.Accounting.Reporting
Imports Prilelia.Sage200.Finance.Types

Namespace CashBook
    ''' <summary>
    ''' SageDetailsProvider, GetPortalObject and MapMessagesInBatch are reached through Me and are
    ''' inherited from BusinessAPI, not declared here.
    ''' </summary>
    Public MustInherit Class CashBookAPI(Of T As Sage200.Server.BusinessServerAPI)
        Inherits BusinessAPI(Of T)
        Implements ICashBookAPI

        Public MustOverride ReadOnly Property CashBookServerAPI As Server.CashBookServerAPI
        ''' <summary>
        ''' Used only by PrintCashBook, as the single TRAN_TYPE criterion value.
        ''' </summary>
        Public MustOverride ReadOnly Property ModuleType As Sage.Accounting.BankEntryTypeEnum

        <CacheResultByCompany>
        Public Function GetProjectCodes() As List(Of Server.Types.ProjectCodeForBrowse)
            If Me.SageDetailsProvider.IsSageOnline = False Then
                Return Me.CashBookServerAPI.GetProjectCodes()
            Else
                Return CType(Me.GetPortalObject().CallMethod(CashBookServerAPI, "GetProjectCodes", Nothing), List(Of Server.Types.ProjectCodeForBrowse))
            End If
        End Function

        <CacheResultByCompany>
        Public Function GetProjectItems(projectCode As String, asCostElseRevenue As Boolean) As List(Of Server.Types.ProjectItemForBrowse)
            If Me.SageDetailsProvider.IsSageOnline = False Then
                Return Me.CashBookServerAPI.GetProjectItems(projectCode, asCostElseRevenue)
            Else
                ' Both arguments are packed into an Object array in the server's parameter order,
                ' projectCode then asCostElseRevenue, so reordering the parameters needs the array
                ' changed too.
                Return CType(Me.GetPortalObject().CallMethod(CashBookServerAPI, "GetProjectItems", New Object() {projectCode, asCostElseRevenue}), List(Of Server.Types.ProjectItemForBrowse))
            End If
        End Function

        <CacheResultByCompany>
        Public Function GetCostRevenueTypes() As List(Of DTO.Base.CodeAndNameDTO)
            If Me.SageDetailsProvider.IsSageOnline = False Then
                Return Me.CashBookServerAPI.GetCostRevenueTypes()
            Else
                Return CType(Me.GetPortalObject().CallMethod(CashBookServerAPI, "GetCostRevenueTypes", Nothing), List(Of DTO.Base.CodeAndNameDTO))
            End If
        End Function

        <CacheResultByCompany>
        Public Function GetBanks() As List(Of Server.Types.BankDTO)
            If Me.SageDetailsProvider.IsSageOnline = False Then
                Return Me.CashBookServerAPI.GetBanks()
            Else
                Return CType(Me.GetPortalObject().CallMethod(CashBookServerAPI, "GetBanks", Nothing), List(Of Server.Types.BankDTO))
            End If
        End Function

        <CacheResultByCompany>
        Public Function GetCostCentres() As List(Of DTO.Base.CodeAndNameDTO)
            If Me.SageDetailsProvider.IsSageOnline = False Then
                Return Me.CashBookServerAPI.GetCostCentres()
            Else
                Return CType(Me.GetPortalObject().CallMethod(CashBookServerAPI, "GetCostCentres", Nothing), List(Of DTO.Base.CodeAndNameDTO))
            End If
        End Function

        <CacheResultByCompany>
        Public Function GetDepartments() As List(Of DTO.Base.CodeAndNameDTO)
            If Me.SageDetailsProvider.IsSageOnline = False Then
                Return Me.CashBookServerAPI.GetDepartments()
            Else
                Return CType(Me.GetPortalObject().CallMethod(CashBookServerAPI, "GetDepartments", Nothing), List(Of DTO.Base.CodeAndNameDTO))
            End If
        End Function

        <CacheResultByCompany>
        Public Function GetNominalAccounts() As List(Of Server.Types.NominalAccountBrowseDTO)
            If Me.SageDetailsProvider.IsSageOnline = False Then
                Return Me.CashBookServerAPI.GetNominalAccounts()
            Else
                Return CType(Me.GetPortalObject().CallMethod(CashBookServerAPI, "GetNominalAccounts", Nothing), List(Of Server.Types.NominalAccountBrowseDTO))
            End If
        End Function

        <CacheResultByCompany>
        Public Function GetCurrencies() As List(Of DTO.Base.CodeAndNameDTO)
            If Me.SageDetailsProvider.IsSageOnline = False Then
                Return Me.CashBookServerAPI.GetCurrencies()
            Else
                Return CType(Me.GetPortalObject().CallMethod(CashBookServerAPI, "GetCurrencies", Nothing), List(Of DTO.Base.CodeAndNameDTO))
            End If
        End Function

        <CacheResultByCompany>
        Public Overridable Function GetTaxCodes() As List(Of Server.Types.TaxCodeDTO)
            If Me.SageDetailsProvider.IsSageOnline = False Then
                Return Me.CashBookServerAPI.TaxCodes()
            Else
                Return CType(Me.GetPortalObject().CallMethod(CashBookServerAPI, "TaxCodes", Nothing), List(Of Server.Types.TaxCodeDTO))
            End If
        End Function

        ''' <summary>
        ''' Has no CacheResultByCompany attribute, unlike the other lookups in this class.
        ''' </summary>
        Public Function GetTransactionAnalysisCodes() As List(Of DTO.Base.CodeAndNameDTO)
            If Me.SageDetailsProvider.IsSageOnline = False Then
                Return Me.CashBookServerAPI.GetTransactionAnalysisCodes()
            Else
                Return CType(Me.GetPortalObject().CallMethod(CashBookServerAPI, "GetTransactionAnalysisCodes", Nothing), List(Of DTO.Base.CodeAndNameDTO))
            End If
        End Function

        Public Function CalculatePrices(batchDTO As IMainBusinessObject) As IMainBusinessObject


            If Me.SageDetailsProvider.IsSageOnline = False Then
                batchDTO = Me.CashBookServerAPI.CalculatePrices(batchDTO)
            Else
                ' The batch is sent as a one-element IMainBusinessObject array, and the server's
                ' returned object replaces the caller's batchDTO instead of the original being
                ' changed.
                batchDTO = CType(Me.GetPortalObject().CallMethod(CashBookServerAPI, "CalculatePrices", New IMainBusinessObject() {batchDTO}), IMainBusinessObject)
            End If

            ' DirectCast requires the returned object to be a DTO.Base.MainBusinessDTO, otherwise
            ' InvalidCastException is raised before the batch is returned.
            MapMessagesInBatch(DirectCast(batchDTO, DTO.Base.MainBusinessDTO))

            Return batchDTO
        End Function

        ''' <summary>
        ''' Returns True once the report has run. Any exception is rethrown, so the method either
        ''' returns True or throws.
        ''' </summary>
        Public Function PrintCashBook(banks As List(Of String), useLayout As String) As Boolean
            Dim success As Boolean = False


            Try
                Dim report As Report = Sage.Accounting.Application.ReportingService.CreateReport()
                Dim criteria As New Criteria
                Dim criterion As Criterion
                criterion = criteria.Add()
                criterion.Name = "ACCOUNT_CODE"
                Dim values As List(Of Object) = New List(Of Object)
                For Each val In banks
                    ' Bank codes arrive as strings and become Int32 values. For example, {"1200",
                    ' "1210"} gives {1200, 1210}. A non-numeric code throws FormatException, and a
                    ' Nothing entry becomes 0.
                    values.Add(Convert.ToInt32(val)) 'Convert to integer if need be
                Next
                criterion.Values = values.ToArray()

                ' ACCOUNT_DESC, TRAN_DATE and STATEMENT_PAGE_NUMBER are added with no values
                ' assigned.
                criterion = criteria.Add()
                criterion.Name = "ACCOUNT_DESC"

                criterion = criteria.Add()
                criterion.Name = "TRAN_DATE"

                criterion = criteria.Add()
                criterion.Name = "TRAN_TYPE"
                ' The list is reused for TRAN_TYPE. ToArray already copied the bank codes into
                ' their own array, so clearing it does not empty the ACCOUNT_CODE criterion.
                values.Clear()
                values.Add(ModuleType)
                criterion.Values = values.ToArray()

                criterion = criteria.Add()
                criterion.Name = "STATEMENT_PAGE_NUMBER"

                ' useLayout names the report layout file to run.
                report.FileName = useLayout
                ' Preview mode shows the report instead of sending it to another output.
                report.OutputMode = Sage.Accounting.Reporting.OutputModeEnum.Preview
                report.Criteria = criteria

                'run the report to preview
                report.Run()
                success = True
            Catch ex As Exception
                Throw
            End Try


            Return success

        End Function
    End Class

End Namespace
