' Cash-book receipt browses that build on the shared bank, cost-centre, tax-code and
' nominal-account lookups, each reading its rows through an ICBReceiptsAPI property. Some browses
' write the picked row back into spreadsheet columns bound to receipt or receipt-detail fields.
' The CBReceiptsAPI property must be set before data is requested, because each GetData
' dereferences it. BanksForPrint narrows the bank list to the identifiers it is given and allows
' several banks to be chosen.
Imports Prilelia.Excelerator.Sage200.Finance
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.CashBook
Imports Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Excelerator.Sage200.Browses.SL
Imports Prilelia.Excelerator.Sage200.Browses.NL
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Excelerator.Sage200.Browses
Imports System.Linq.Expressions

Namespace Prilelia.Excelerator.Sage200.CBReceipts.Browses

Public Class Banks
    Inherits Global.Prilelia.Excelerator.Sage200.Browses.SL.Banks

    Public Property CBReceiptsAPI As ICBReceiptsAPI

    ''' <summary>
    ''' Writes four values from the chosen bank into the row at useIndex: id, description, sort code
    ''' and account number. Each target column is found by a lambda over CBReceiptDTO rather than by
    ''' a fixed column.
    ''' </summary>
    Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As BankDTO)
        Me.SpreadsheetIOAPI.PutValue(useIndex, Function(x As CBReceiptDTO) x.BankReference, resultSet.Id)
        Me.SpreadsheetIOAPI.PutValue(useIndex, Function(x As CBReceiptDTO) x.AccountDescription, resultSet.Description)
        Me.SpreadsheetIOAPI.PutValue(useIndex, Function(x As CBReceiptDTO) x.SortCode, resultSet.SortCode)
        Me.SpreadsheetIOAPI.PutValue(useIndex, Function(x As CBReceiptDTO) x.AccountNumber, resultSet.AccountNumber)
    End Sub

    Protected Overrides Function GetData() As IList(Of BankDTO)
        ' The caption is set on every fetch, so subclasses that call MyBase.GetData also get it.
        Me.ItemSource.Caption = "Bank Details"
        Return CBReceiptsAPI.GetBanks()
    End Function
End Class

Public Class BanksForPrint
    Inherits Banks

    Private _banks As List(Of String)

    ''' <summary>
    ''' Only banks whose Id appears in selItems are offered, so an empty list gives an empty browse.
    ''' </summary>
    Public Sub New(selItems As List(Of String))
        _banks = selItems
        IsMultiSelectionAllowed = True
        UseMultiSelection = True
    End Sub

    Protected Overrides Function GetData() As IList(Of BankDTO)
        ' The filter runs over the fetched banks, so if selItems lists "B1" twice, bank B1 still
        ' appears once.
        Return MyBase.GetData().Where(Function(b) _banks.Contains(b.Id)).ToList
    End Function

    Protected Overrides Sub CreateBrowseForm()
        MyBase.CreateBrowseForm()
    End Sub

    ''' <summary>
    ''' This override has no body, so selecting rows here writes nothing into the sheet.
    ''' </summary>
    Protected Overrides Sub InternalCopyResults()

    End Sub


End Class

Public Class CostCentres
    Inherits Global.Prilelia.Excelerator.Sage200.Browses.NL.CostCentres

    Public Property CBReceiptsAPI As ICBReceiptsAPI

    Protected Overrides Function GetData() As IList(Of Global.Prilelia.DTO.Base.CodeAndNameDTO)
        Return Me.CBReceiptsAPI.GetCostCentres()
    End Function
End Class

''' <summary>
''' Reads the same tax codes as TaxCodes but is bound to CBReceiptDetailDTO rows rather than receipt
''' headers.
''' </summary>
Public Class TaxCodesDetails
    Inherits TaxCodesBrowseBaseGeneric(Of CBReceiptDetailDTO)

    Public Property CBReceiptsAPI As ICBReceiptsAPI

    Protected Overrides Function GetData() As IList(Of TaxCodeDTO)
        Return Me.CBReceiptsAPI.GetTaxCodes
    End Function

End Class

Public Class TaxCodes
    Inherits TaxCodesBrowseBaseGeneric(Of CBReceiptDTO)

    Public Property CBReceiptsAPI As ICBReceiptsAPI

    Protected Overrides Function GetData() As IList(Of TaxCodeDTO)
        Return Me.CBReceiptsAPI.GetTaxCodes
    End Function

End Class

Public Class NominalAccounts
    Inherits Global.Prilelia.Excelerator.Sage200.Browses.NL.NominalAccounts

    Public Property CBReceiptsAPI As ICBReceiptsAPI

    ''' <summary>
    ''' Reads CostCentre.Code and Department.Code, so both must be non-null on every returned
    ''' account row.
    ''' </summary>
    Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As NominalAccountBrowseDTO)
        Me.SpreadsheetIOAPI.PutValue(useIndex, Function(x As CBReceiptDetailDTO) x.NominalAccountDTO.AccountReference, resultSet.Reference)
        Me.SpreadsheetIOAPI.PutValue(useIndex, Function(x As CBReceiptDetailDTO) x.NominalAccountDTO.CostCentre, resultSet.CostCentre.Code)
        Me.SpreadsheetIOAPI.PutValue(useIndex, Function(x As CBReceiptDetailDTO) x.NominalAccountDTO.Department, resultSet.Department.Code)
        Me.SpreadsheetIOAPI.PutValue(useIndex, Function(x As CBReceiptDetailDTO) x.NominalAccountDTO.Name, resultSet.Name)
    End Sub

    Protected Overrides Function GetData() As IList(Of NominalAccountBrowseDTO)
        Dim ret = Me.CBReceiptsAPI.GetNominalAccounts()
        Return ret
    End Function
End Class

End Namespace
