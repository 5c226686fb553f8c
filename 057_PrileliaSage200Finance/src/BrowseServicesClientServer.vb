' Exposes the browse and lookup queries (customers, suppliers, stock, orders, nominal accounts,
' tax codes, currencies and similar lists) behind IBrowseServicesServer, choosing at each call how
' to reach the business server. Every public method asks SageDetailsProvider whether Sage is
' online. When it is online, the call goes through the portal object found by GetPortalObject,
' naming the server method as a string. When it is offline, the same method is called directly on
' the lazily created BrowseServicesServer. SageDetailsProvider must therefore be assigned before
' any method or BusinessServerAPI is used.
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Types

Public Class BrowseServicesClientServer(Of TLicenceService As {New, API.Framework.Licence.LicenceService})
	Implements IBrowseServicesServer
	''' <summary>
	''' Every method calls IsSageOnline on this provider, and so does the first read of
	''' BusinessServerAPI, so leaving it Nothing makes those calls throw NullReferenceException.
	''' </summary>
	Public Property SageDetailsProvider As Sage200.Types.Interfaces.ISageDetailsProvider
	Private _businessServerApi As Server.CoreBrowse.BrowseServicesServer
	Public ReadOnly Property BusinessServerAPI As Server.CoreBrowse.BrowseServicesServer
		Get
			' The server object is built once, on first access, and then reused. The IsSageOnline
			' value copied into its SageVersionProvider is read only at that moment, so a later
			' change in the provider's online state is not passed on to this instance.
			If _businessServerApi Is Nothing Then
				_businessServerApi = New Server.CoreBrowse.BrowseServicesServer

				_businessServerApi.SageVersionProvider = New Sage200.Server.SageVersionProvider With {
			.IsSageOnline = SageDetailsProvider.IsSageOnline(),
			.IsSage2013AndHigher = .IsSage2013AndHigher,
			.SageVersion = .SageVersion,
			.ActiveUserName = .ActiveUserName
		}
			End If

			Return _businessServerApi

		End Get
	End Property


	Public Function CustomersByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object) Implements IBrowseServicesServer.CustomersByFieldsAsObjects
		' Online calls pass the server instance, the method name as text and the arguments to
		' CallMethod. The text must match the server method name exactly. The result is converted
		' with CType, so a returned object of another type raises InvalidCastException. Offline
		' calls run the same method in process.
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "CustomersByFieldsAsObjects", dataArgs), List(Of Object))
		Else
			Return BusinessServerAPI.CustomersByFieldsAsObjects(dataArgs)
		End If
	End Function
	Public Function SuppliersByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object) Implements IBrowseServicesServer.SuppliersByFieldsAsObjects
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "SuppliersByFieldsAsObjects", dataArgs), List(Of Object))
		Else
			Return BusinessServerAPI.SuppliersByFieldsAsObjects(dataArgs)
		End If
	End Function
	Public Function StockByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object) Implements IBrowseServicesServer.StockByFieldsAsObjects
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "StockByFieldsAsObjects", dataArgs), List(Of Object))
		Else
			Return BusinessServerAPI.StockByFieldsAsObjects(dataArgs)
		End If
	End Function
	Public Function GetSalesTaxCodes() As List(Of DTO.Base.CodeAndNameDTO) Implements IBrowseServicesServer.GetSalesTaxCodes
		If SageDetailsProvider.IsSageOnline() Then
			' This method passes Nothing as the argument, while GetNominalAccounts,
			' GetCostCentres, GetDepartments and GetNominalTransactionAnalyses pass no argument at
			' all. Keep each method's existing form when editing it.
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetSalesTaxCodes", Nothing), List(Of DTO.Base.CodeAndNameDTO))
		Else
			Return BusinessServerAPI.GetSalesTaxCodes()
		End If
	End Function
	Public Function GetCountries() As List(Of DTO.Base.CodeAndNameDTO) Implements IBrowseServicesServer.GetCountries
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetCountries", Nothing), List(Of DTO.Base.CodeAndNameDTO))
		Else
			Return BusinessServerAPI.GetCountries()
		End If
	End Function

	Public Function GetDocumentLayouts(enumValue As DocumentTypeEnum) As List(Of DTO.Base.CodeAndNameDTO) Implements IBrowseServicesServer.GetDocumentLayouts
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetDocumentLayouts", enumValue), List(Of DTO.Base.CodeAndNameDTO))
		Else
			Return BusinessServerAPI.GetDocumentLayouts(enumValue)
		End If
	End Function

	Public Function OrdersByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object) Implements IBrowseServicesServer.OrdersByFieldsAsObjects
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "OrdersByFieldsAsObjects", dataArgs), List(Of Object))
		Else
			Return BusinessServerAPI.OrdersByFieldsAsObjects(dataArgs)
		End If
	End Function

	Public Function PurchaseOrdersByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object) Implements IBrowseServicesServer.PurchaseOrdersByFieldsAsObjects
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "PurchaseOrdersByFieldsAsObjects", dataArgs), List(Of Object))
		Else
			Return BusinessServerAPI.PurchaseOrdersByFieldsAsObjects(dataArgs)
		End If
	End Function
	Public Function GetNominalAccounts() As List(Of Server.Types.NominalAccountBrowseDTO) Implements IBrowseServicesServer.GetNominalAccounts
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(Me.BusinessServerAPI, "GetNominalAccounts"), List(Of Server.Types.NominalAccountBrowseDTO))
		Else
			Return BusinessServerAPI.GetNominalAccounts()
		End If
	End Function
	Public Function GetCostCentres() As List(Of DTO.Base.CodeAndNameDTO) Implements IBrowseServicesServer.GetCostCentres
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetCostCentres"), List(Of DTO.Base.CodeAndNameDTO))
		Else
			Return BusinessServerAPI.GetCostCentres()
		End If
	End Function
	Public Function GetDepartments() As List(Of DTO.Base.CodeAndNameDTO) Implements IBrowseServicesServer.GetDepartments
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetDepartments"), List(Of DTO.Base.CodeAndNameDTO))
		Else
			Return BusinessServerAPI.GetDepartments()
		End If
	End Function
	Public Function GetCurrencies() As List(Of DTO.Base.CodeAndNameDTO) Implements IBrowseServicesServer.GetCurrencies
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetCurrencies", Nothing), List(Of DTO.Base.CodeAndNameDTO))
		Else
			Return BusinessServerAPI.GetCurrencies()
		End If
	End Function
	Public Function GetNominalTransactionAnalyses() As List(Of DTO.Base.CodeAndNameDTO) Implements IBrowseServicesServer.GetNominalTransactionAnalyses
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetNominalTransactionAnalyses"), List(Of DTO.Base.CodeAndNameDTO))
		Else
			Return BusinessServerAPI.GetNominalTransactionAnalyses()
		End If
	End Function

	Public Function GetCustomersCreditDebitEntries(dataArgs As BrowseGetDataArgs) As Server.Types.LedgerInvoice.Allocation.LedgerAllocationCreditDebitDTO Implements IBrowseServicesServer.GetCustomersCreditDebitEntries
		If SageDetailsProvider.IsSageOnline() Then
			' Here dataArgs is wrapped in a one-element BrowseGetDataArgs array, while the list
			' browses such as CustomersByFieldsAsObjects pass it bare.
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetCustomersCreditDebitEntries",
			New BrowseGetDataArgs() {dataArgs}), Server.Types.LedgerInvoice.Allocation.LedgerAllocationCreditDebitDTO)
		Else
			Return BusinessServerAPI.GetCustomersCreditDebitEntries(dataArgs)
		End If
	End Function

	Public Function GetSuppliersCreditDebitEntries(dataArgs As BrowseGetDataArgs) As Server.Types.LedgerInvoice.Allocation.LedgerAllocationCreditDebitDTO Implements IBrowseServicesServer.GetSuppliersCreditDebitEntries
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "GetSuppliersCreditDebitEntries",
			New BrowseGetDataArgs() {dataArgs}), Server.Types.LedgerInvoice.Allocation.LedgerAllocationCreditDebitDTO)
		Else
			Return BusinessServerAPI.GetSuppliersCreditDebitEntries(dataArgs)
		End If
	End Function

	Public Function NominalAccountsByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object) Implements IBrowseServicesServer.NominalAccountsByFieldsAsObjects
		' Like the credit and debit lookups, this method passes dataArgs inside a one-element
		' array, not bare.
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "NominalAccountsByFieldsAsObjects", New BrowseGetDataArgs() {dataArgs}), List(Of Object))
		Else
			Return BusinessServerAPI.NominalAccountsByFieldsAsObjects(dataArgs)
		End If
	End Function
	''' <summary>
	''' Returns Nothing when offline, so callers use it only inside their online branch. Otherwise
	''' it scans every type in the assembly that defines Sage.ObjectStore.Connection for the first
	''' one whose simple name is ClientPortal, ignoring the namespace. It then reads that type's
	''' public static Portal property, which is why GetValue receives Nothing. If no type has that
	''' name, FirstOrDefault yields Nothing and GetProperty throws NullReferenceException. The scan
	''' repeats on every call.
	''' </summary>
	Protected Function GetPortalObject() As Object
		If SageDetailsProvider.IsSageOnline() Then
			Return GetType(Sage.ObjectStore.Connection).Assembly.GetTypes().FirstOrDefault(Function(t) t.Name = "ClientPortal").GetProperty("Portal", Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public).GetValue(Nothing)
		Else
			Return Nothing
		End If
	End Function


	Public Function OrderProcessingStockByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object) Implements IBrowseServicesServer.OrderProcessingStockByFieldsAsObjects
		If SageDetailsProvider.IsSageOnline() Then
			Return CType(GetPortalObject().CallMethod(BusinessServerAPI, "OrderProcessingStockByFieldsAsObjects", dataArgs), List(Of Object))
		Else
			Return BusinessServerAPI.OrderProcessingStockByFieldsAsObjects(dataArgs)
		End If
	End Function
End Class
