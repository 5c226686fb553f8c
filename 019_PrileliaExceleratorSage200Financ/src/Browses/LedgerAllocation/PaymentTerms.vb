' Generic browses for trader allocation sheets that fetch a list from an IBrowseServicesServer and
' write the chosen item back into the workbook. T is the allocation DTO type, and its name
' prefixes the range names. The cost centre, department and nominal account browses take a row
' number from the range the browse was opened on and write into that row's BankCharges_n ranges.
' The currency browse writes to the ChequeCurrency property of T instead.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.DTO.Base.Models

Namespace Prilelia.Excelerator.Sage200.Finance.Browses.LedgerAllocation
	Public Class CostCentres(Of T As Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation.TraderAllocationDTO)
		Inherits Prilelia.Excelerator.Sage200.Browses.NL.CostCentres

		Public Property BrowseServicesServer As IBrowseServicesServer

		''' <summary>
		''' Slot 0 takes T's type name and slot 1 the bank charge row, so T named Foo and row 2 give
		''' Foo.BankCharges_2.CostCentre.
		''' </summary>
		Private Const BankChargesRangeName As String = "{0}.BankCharges_{1}.CostCentre"

		Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As Prilelia.DTO.Base.CodeAndNameDTO)
			Dim rangeName As String = Me.CurrentRange.PropertyName.FullName()

			Dim RowNum As String
			' Regex.Match returns the first run of digits anywhere in the full range name, so
			' Foo.BankCharges_2.Department yields 2; digits appearing earlier in the name would be
			' taken instead.
			RowNum = System.Text.RegularExpressions.Regex.Match(rangeName, "\d+").Value

			SpreadsheetIOAPI.PutValue(useIndex, _
																  SpreadsheetIOAPI.ExcelMetaData(String.Format(BankChargesRangeName, GetType(T).Name, RowNum)), _
																  resultSet.Code)
		End Sub

		Protected Overrides Function GetData() As IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
			Return BrowseServicesServer.GetCostCentres()
		End Function
	End Class

	Public Class Currencies(Of T As Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation.TraderAllocationDTO)
		Inherits Prilelia.Excelerator.Sage200.Browses.Currencies

		Public Property BrowseServicesServer As IBrowseServicesServer

		Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As CodeAndNameDTO)
			' The lambda selects ChequeCurrency on T, so the currency code goes to the range bound
			' to that property rather than to a BankCharges row.
			SpreadsheetIOAPI.PutValue(Of T)(useIndex, Function(x) x.ChequeCurrency, resultSet.Code)
		End Sub

		Protected Overrides Function GetData() As IList(Of CodeAndNameDTO)
			Return BrowseServicesServer.GetCurrencies()
		End Function

	End Class

	Public Class Departments(Of T As Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation.TraderAllocationDTO)
		Inherits Prilelia.Excelerator.Sage200.Browses.NL.Departments

		Public Property BrowseServicesServer As IBrowseServicesServer

		Private Const BankChargesRangeName As String = "{0}.BankCharges_{1}.Department"

		Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As Prilelia.DTO.Base.CodeAndNameDTO)

			Dim rangeName As String = Me.CurrentRange.PropertyName.FullName()

			Dim RowNum As String
			RowNum = System.Text.RegularExpressions.Regex.Match(rangeName, "\d+").Value

			SpreadsheetIOAPI.PutValue(useIndex, _
																  SpreadsheetIOAPI.ExcelMetaData(String.Format(BankChargesRangeName, GetType(T).Name, RowNum)), _
																  resultSet.Code)
		End Sub

		Protected Overrides Function GetData() As IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
			' Unlike the other browses here, departments are loaded into ItemSource.Items
			' directly, and Nothing is returned in place of a list.
			ItemSource.Items = BrowseServicesServer.GetDepartments()
			Return Nothing
		End Function
	End Class

	Public Class NominalAccounts(Of T As Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation.TraderAllocationDTO)
		Inherits Prilelia.Excelerator.Sage200.Browses.NL.NominalAccounts

		Public Property BrowseServicesServer As IBrowseServicesServer

		Private Const CostCentreRangeName As String = "{0}.BankCharges_{1}.CostCentre"
		Private Const DepartmentRangeName As String = "{0}.BankCharges_{1}.Department"
		Private Const NameRangeName As String = "{0}.BankCharges_{1}.Name"

		''' <summary>
		''' One pick fills a whole bank charge row: the account reference goes to the range the
		''' browse was opened on, and its cost centre, department and name go to the sibling ranges
		''' of the same row.
		''' </summary>
		Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As Prilelia.Sage200.Finance.Server.Types.NominalAccountBrowseDTO)
			Dim rangeName As String = Me.CurrentRange.PropertyName.FullName()

			SpreadsheetIOAPI.PutValue(useIndex, _
																 Me.CurrentRange, _
																 resultSet.Reference)

			Dim RowNum As String
			' Opened on Foo.BankCharges_4.NominalAccount, this gives 4, so the three writes below
			' land on BankCharges_4.
			RowNum = System.Text.RegularExpressions.Regex.Match(rangeName, "\d+").Value

			SpreadsheetIOAPI.PutValue(useIndex, _
																  SpreadsheetIOAPI.ExcelMetaData(String.Format(CostCentreRangeName, GetType(T).Name, RowNum)), _
																  resultSet.CostCentre.Code)

			SpreadsheetIOAPI.PutValue(useIndex, _
																  SpreadsheetIOAPI.ExcelMetaData(String.Format(DepartmentRangeName, GetType(T).Name, RowNum)), _
																  resultSet.Department.Code)

			SpreadsheetIOAPI.PutValue(useIndex, _
																  SpreadsheetIOAPI.ExcelMetaData(String.Format(NameRangeName, GetType(T).Name, RowNum)), _
																  resultSet.Name)
		End Sub

		Protected Overrides Function GetData() As IList(Of Prilelia.Sage200.Finance.Server.Types.NominalAccountBrowseDTO)
			Return BrowseServicesServer.GetNominalAccounts()
		End Function

	End Class

End Namespace
