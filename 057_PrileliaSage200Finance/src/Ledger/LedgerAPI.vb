Imports Prilelia.Sage200.Finance.Server.Ledger
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Core
Imports Prilelia.Sage200.Core.Extensions
Imports Sage.Accounting
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Helper
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base

Namespace Ledger
    'Finance master API base
    Public MustInherit Class LedgerAPI(Of TServerApi As Prilelia.Sage200.Server.BusinessServerAPI)

        Inherits BusinessAPI(Of TServerApi)
        Implements ILedgerAPI

        ''' <summary>
        ''' Server API used directly on the local path and named as the target of every portal call
        ''' for the base lookups.
        ''' </summary>
        Protected MustOverride ReadOnly Property LedgerBaseAPI As LedgerBaseServerAPI

        Public Property Ledger As Object

        ''' <summary>
        '''     This is the SDO name for the report that will print a list of master data items
        '''     This must reside in the same place as the Report Maintenance setup;
        '''     normally: ...Sage-Accounting-Data\Reports
        '''     This must be configured for the base module of the inheriting business object
        ''' </summary>
        Protected Overridable ReadOnly Property PrintCriteriaName As String

        ''' <summary>
        '''     This is the criteria code that will be passed to the Sage report to chose the list of items to print
        '''     Format should begin and end with [
        ''' </summary>
        Public Overridable ReadOnly Property KeyCriteria As String

        ''' <summary>
        '''     This is a concrete list of Sage criteria that will be printed with blank values
        '''     as a way of setting criteria available to user in the report builder
        '''     Format should begin and end with [
        ''' </summary>
        Public Overridable ReadOnly Property Criterias As List(Of String)

        ''' <summary>
        '''     Get the cost centres
        ''' </summary>
        <Attributes.CacheResultByCompany>
        Public Function GetCostCentres() As List(Of CodeAndNameDTO) Implements ILedgerAPI.GetCostCentres
            ' Every lookup in this file uses this split. Online calls go through the portal, which
            ' names the server member as text, so renaming a server method breaks only the online
            ' path. Otherwise the local server API is called directly.
            If SageDetailsProvider.IsSageOnline Then
                Return GetPortalObject().CallMethod(LedgerBaseAPI, "GetCostCentres", Nothing)
            Else
                Return LedgerBaseAPI.GetCostCentres
            End If
        End Function

        ''' <summary>
        '''     Get the departments
        ''' </summary>
        <Attributes.CacheResultByCompany>
        Public Function GetDepartments() As List(Of CodeAndNameDTO) Implements ILedgerAPI.GetDepartments
            If SageDetailsProvider.IsSageOnline Then
                Return GetPortalObject().CallMethod(LedgerBaseAPI, "GetDepartments", Nothing)
            Else
                Return LedgerBaseAPI.GetDepartments
            End If
        End Function

        <Attributes.CacheResultByCompany>
        Public Function GetNominalAccounts() As List(Of NominalAccountBrowseDTO) Implements ILedgerAPI.GetNominalAccounts
            If SageDetailsProvider.IsSageOnline Then
                Return GetPortalObject().CallMethod(LedgerBaseAPI, "GetNominalAccounts", Nothing)
            Else
                Return LedgerBaseAPI.GetNominalAccounts
            End If
        End Function

        <Attributes.CacheResultByCompany>
        Public Function GetNominalAccountsByFields(fields As IEnumerable(Of String)) As List(Of List(Of String)) Implements ILedgerAPI.GetNominalAccountsByFields
            ' The field list is sent to the portal as the single element of a one-element array.
            If SageDetailsProvider.IsSageOnline Then
                Return GetPortalObject().CallMethod(LedgerBaseAPI, "GetNominalAccountsByFields", {fields})
            Else
                Return LedgerBaseAPI.GetNominalAccountsByFields(fields)
            End If
        End Function
        ''' <summary>
        ''' Unlike the lookups around it, this method and GetTaxCodes carry no CacheResultByCompany
        ''' attribute.
        ''' </summary>
        Public Function GetNominalTransactionAnalysises() As List(Of CodeAndNameDTO) Implements ILedgerAPI.GetNominalTransactionAnalysises
            If SageDetailsProvider.IsSageOnline Then
                Return GetPortalObject().CallMethod(LedgerBaseAPI, "GetNominalTransactionAnalysises", Nothing)
            Else
                Return LedgerBaseAPI.GetNominalTransactionAnalysises
            End If
        End Function
        Public Function GetTaxCodes() As List(Of TaxCodeDTO) Implements ILedgerAPI.GetTaxCodes
            If SageDetailsProvider.IsSageOnline Then
                ' The portal member is named "TaxCodes", matching the server property read below,
                ' not this method's name.
                Return GetPortalObject().CallMethod(LedgerBaseAPI, "TaxCodes", Nothing)
            Else
                Return LedgerBaseAPI.TaxCodes
            End If
        End Function

        ''' <summary>
        '''     Returns a list of Document Types for Entry Screens
        ''' </summary>
        <Attributes.CacheResultByCompany>
        Public Function GetDocumentTypes() As List(Of CodeAndNameDTO) Implements ILedgerAPI.GetDocumentTypes
            If SageDetailsProvider.IsSageOnline Then
                Return GetPortalObject().CallMethod(LedgerBaseAPI, "GetDocumentTypes", Nothing)
            Else
                ' The local list has an empty code and uses each DocumentType member name as its
                ' name, so callers can match only on the name.
                Return [Enum].GetNames(GetType(Server.Types.DocumentType)).Select(
                    Function(d) New CodeAndNameDTO(String.Empty, d)).ToList()
            End If
        End Function

        ''' <summary>
        '''     Function to get the default nominal code details if AUTO is set
        ''' </summary>
        Public Function GetDefaultNominalCodeDetails(accountNumber As String, department As String, costCentre As String) _
            As NominalAccountBrowseDTO Implements ILedgerAPI.GetDefaultNominalCodeDetails
            If SageDetailsProvider.IsSageOnline Then
                Return GetPortalObject().CallMethod(LedgerBaseAPI, "GetDefaultNominalCodeDetails",
                                                    {accountNumber, department, costCentre})
            Else
                Return LedgerBaseAPI.GetDefaultNominalCodeDetails(accountNumber, department, costCentre)
            End If
        End Function

        ''' <summary>
        '''     This method must be overridden in the derived class
        '''     to include an Exclusive criteria\layout for the primary
        '''     module and AllRecords for the rest
        ''' </summary>
        Protected Overridable Sub AddCriteria(ByVal criterion As Sage.Accounting.Reporting.Criteria, ByVal items As List(Of String))
        End Sub

        ''' <summary>
        '''     Print the layout for a list of items via object specific code
        ''' </summary>
        Public Overridable Function PrintItems(ByVal items As List(Of String), ByVal useLayout As String) As Boolean Implements Prilelia.Sage200.Finance.Types.ILedgerAPI.PrintItems
            ' An empty or missing list counts as a successful print, and no report is started.
            If items Is Nothing OrElse items.Count = 0 Then _
                Return True
            If String.IsNullOrWhiteSpace(useLayout) Then Throw New ArgumentNullException(NameOf(useLayout))
            ' Every '#' is removed, not only a leading one: "#Invoice#2" becomes "Invoice2".
            If useLayout.StartsWith("#") Then useLayout = useLayout.Replace("#", String.Empty)

            Dim helper As New ReportHelper()
            ' ReportHelper takes a list of Object, so the codes are copied into a new list.
            Dim itemObjects As New List(Of Object)
            For Each item In items
                itemObjects.Add(CType(item, Object))
            Next
            Return helper.PrintItems(itemObjects, useLayout,
                Sub(criteria As Sage.Accounting.Reporting.Criteria, sageItems As List(Of Object))
                    ' The key criterion receives every requested code as its values, so the report
                    ' prints exactly those items.
                    Dim criterion As Sage.Accounting.Reporting.Criterion = criteria.Add()
                    criterion.Name = KeyCriteria
                    Dim values As New List(Of Object)
                    For Each value In items
                        values.Add(CType(value, Object))
                    Next
                    criterion.Values = values.ToArray()
                    ' Each name in Criterias is added with a blank value so that it shows up in
                    ' the report builder without narrowing the selection.
                    helper.AddBlankCriterion(criteria, Criterias)
                End Sub)
        End Function

    End Class


    'Finance master API base
    Public MustInherit Class LedgerInvoiceAPI(Of TBase As {New, Server.Types.LedgerBaseDTO},
                                                 THeader As Server.Types.LedgerDTO,
                                                 TServerApi As Prilelia.Sage200.Server.BusinessServerAPI)
        Inherits LedgerAPI(Of TServerApi)
        Implements ILedgerInvoiceAPI(Of THeader)

        ''' <summary>
        '''     Sets the licence module required
        ''' </summary>
        Protected MustOverride ReadOnly Property LicenceErrorDisplayModuleName As String

        ''' <summary>
        ''' After either path, a non-empty ErrorList aborts the call. Messages are mapped on the
        ''' batch first, and only the first error's description becomes the exception message.
        ''' </summary>
        Public Function CalculateTax(batchDTO As Prilelia.DTO.Base.Core.IMainBusinessObject) As Prilelia.DTO.Base.Core.IMainBusinessObject _
            Implements ILedgerInvoiceAPI(Of THeader).CalculateTax
            If SageDetailsProvider.IsSageOnline Then
                ' Online tax calculation runs through RunAsync on the batch itself rather than
                ' through GetPortalObject.
                batchDTO = RunAsync(batchDTO, "CalculateTaxAsync", Nothing)
            Else
                batchDTO = LedgerInvoiceAPI.CalculateTax(batchDTO)
            End If
            If batchDTO.ErrorList.Count > 0 Then
                MapMessagesInBatch(batchDTO)
                Throw New Exception(batchDTO.ErrorList(0).Description)
            End If
            Return batchDTO
        End Function

        Public Function GetTransactions(dataArgs As Prilelia.DTO.Base.Models.TaskServiceArgs) As List(Of LedgerDTO) Implements Types.ILedgerInvoiceAPI(Of THeader).GetTransactions
            If SageDetailsProvider.IsSageOnline Then
                Return GetPortalObject().CallMethod(LedgerInvoiceAPI, "GetTransactions", {dataArgs})
            Else
                Return LedgerInvoiceAPI.GetTransactions(dataArgs)
            End If
        End Function

        ''' <summary>
        '''     Enquires in to the Purchase History data and returns Ledger Accounts data
        ''' </summary>
        ''' <param name="enquiriesData">Accepts the Purchase history ledger credentials
        ''' </param>
        ''' <returns>Returns the Account details
        ''' </returns>
        Public Function TransactionEnquiry(enquiriesData As List(Of Server.Types.LedgerTransactionEnquiryDTO)) _
            As List(Of THeader) Implements Types.ILedgerInvoiceAPI(Of THeader).TransactionEnquiry
            If SageDetailsProvider.IsSageOnline Then
                Return GetPortalObject().CallMethod(LedgerInvoiceAPI, "TransactionEnquiry", {enquiriesData})
            Else
                Return LedgerInvoiceAPI.TransactionEnquiry(enquiriesData)
            End If
        End Function

        <Attributes.CacheResultByCompany>
        Public Function GetProjectCodes() As List(Of Server.Types.ProjectCodeForBrowse) Implements ILedgerInvoiceAPI(Of THeader).GetProjectCodes
            If SageDetailsProvider.IsSageOnline Then
                Return GetPortalObject().CallMethod(LedgerInvoiceAPI, "GetProjectCodes", Nothing)
            Else
                Return LedgerInvoiceAPI.GetProjectCodes
            End If
        End Function

        <Attributes.CacheResultByCompany>
        Public Function GetProjectItems(projectCode As String) As List(Of Server.Types.ProjectItemForBrowse) Implements ILedgerInvoiceAPI(Of THeader).GetProjectItems
            If SageDetailsProvider.IsSageOnline Then
                Return GetPortalObject().CallMethod(LedgerInvoiceAPI, "GetProjectItems", {projectCode})
            Else
                Return LedgerInvoiceAPI.GetProjectItems(projectCode)
            End If
        End Function

        Public Function GetSuppliersByFields(activeStatus As Boolean,
                                             fields As IEnumerable(Of String)) As List(Of List(Of String)) Implements ILedgerInvoiceAPI(Of THeader).GetSuppliersByFields
            If SageDetailsProvider.IsSageOnline Then
                ' activeStatus and fields are passed to the portal as separate arguments, not
                ' wrapped in an array.
                Return GetPortalObject().CallMethod(LedgerInvoiceAPI, "GetSuppliersByFields", activeStatus, fields)
            Else
                Return LedgerInvoiceAPI.GetSuppliersByFields(activeStatus, fields)
            End If
        End Function

        Public Function GetCustomersByFields(activeStatus As Boolean,
                                             fields As IEnumerable(Of String)) As List(Of List(Of String)) Implements ILedgerInvoiceAPI(Of THeader).GetCustomersByFields
            If SageDetailsProvider.IsSageOnline Then
                Return GetPortalObject().CallMethod(LedgerInvoiceAPI, "GetCustomersByFields", activeStatus, fields)
            Else
                Return LedgerInvoiceAPI.GetCustomersByFields(activeStatus, fields)
            End If
        End Function

        ''' <summary>
        ''' Invoice-level server API. It is the local target for the calls above and the named
        ''' target of their portal calls.
        ''' </summary>
        Protected MustOverride ReadOnly Property LedgerInvoiceAPI As Server.LedgerInvoice.LedgerInvoiceServerAPI(
            Of TBase, THeader)

    End Class

End Namespace
