' Browses customer and supplier accounts together and writes the chosen account code back into the
' spreadsheet. ConfigureBrowse sets up each list's columns and caption once and turns on
' multi-selection. GetData then fetches both lists from FinanceBrowseAPI and copies each record
' into a browse row type through Clone. CopyResult puts the selected row's account code into the
' Account field of the TItem row at the given index. FinanceBrowseAPI must be assigned before
' GetData runs.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports System.Linq.Expressions
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Browse

Public MustInherit Class CustomersSuppliers(Of TItem As FinancialTransItemDTO)
    Inherits MultipleBrowseBase(Of CustomerBrowseDTO, SupplierBrowseDTO)
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Its columns are set once in ConfigureBrowse, and its Items are replaced on every GetData
    ''' call.
    ''' </summary>
    Private _customersItemSource As New ItemSource(Of CustomerBrowseDTO)
    Private _suppliersItemSource As New ItemSource(Of SupplierBrowseDTO)
    Public Property FinanceBrowseAPI As IFinanceBrowseAPI
    ''' <summary>
    ''' Set on the first ConfigureBrowse call, so later calls return early instead of rebuilding
    ''' both column lists.
    ''' </summary>
    Private _isConfigured As Boolean

    ''' <summary>
    ''' Each entry pairs a header caption with a property selector, and the list order is the column
    ''' order in the customers grid.
    ''' </summary>
    Protected Function AddColumns() As List(Of ColumnDetails)
        'Customers
        Dim cols As New List(Of ColumnDetails)
        Dim factory As New ColumnFactory(Of CustomerDTO)
        cols.Add(factory.Create("Customer", Function(x) x.AccountCode))
        cols.Add(factory.Create("Alpha", Function(x) x.Alpha))
        cols.Add(factory.Create("Name", Function(x) x.Name))
        cols.Add(factory.Create("Alpha", Function(x) x.Alpha))
        cols.Add(factory.Create("Address 1", Function(x) x.Address1))
        cols.Add(factory.Create("Address 2", Function(x) x.Address2))
        cols.Add(factory.Create("Address 3", Function(x) x.Address3))
        cols.Add(factory.Create("Address 4", Function(x) x.County))
        cols.Add(factory.Create("Telephone", Function(x) x.Telephone))
        Return cols
    End Function


    ''' <summary>
    ''' Same layout as AddColumns for supplier accounts; only the first header differs.
    ''' </summary>
    Protected Function AddSuppliersColumns() As List(Of ColumnDetails)
        'Suppliers
        Dim cols As New List(Of ColumnDetails)
        Dim factory As New ColumnFactory(Of SupplierDTO)
        cols.Add(factory.Create("Supplier", Function(x) x.AccountCode))
        cols.Add(factory.Create("Alpha", Function(x) x.Alpha))
        cols.Add(factory.Create("Name", Function(x) x.Name))
        cols.Add(factory.Create("Alpha", Function(x) x.Alpha))
        cols.Add(factory.Create("Address 1", Function(x) x.Address1))
        cols.Add(factory.Create("Address 2", Function(x) x.Address2))
        cols.Add(factory.Create("Address 3", Function(x) x.Address3))
        cols.Add(factory.Create("Address 4", Function(x) x.County))
        cols.Add(factory.Create("Telephone", Function(x) x.Telephone))
        Return cols
    End Function


    Protected Overrides Sub ConfigureBrowse()
        If _isConfigured = True Then Exit Sub
        _isConfigured = True
        _customersItemSource.PropertiesToDisplay = AddColumns()
        _customersItemSource.Caption = "Customers"

        _suppliersItemSource.PropertiesToDisplay = AddSuppliersColumns()
        _suppliersItemSource.Caption = "Suppliers"

        ' Multi-selection is set on both the form and this browse object.
        Me.BrowseForm.IsMultiSelectionAllowed = True

        Me.IsMultiSelectionAllowed = True

    End Sub

    ''' <summary>
    ''' Both overloads write to the same Account field of TItem, so a pick from either grid fills
    ''' the same spreadsheet cell at useIndex.
    ''' </summary>
    Public Overrides Sub CopyResult(useIndex As Integer, resultSet As CustomerBrowseDTO)
        SpreadsheetIOAPI.PutValue(Of TItem)(useIndex, Function(x) x.Account, resultSet.AccountCode)
    End Sub

    Public Overrides Sub CopyResult(useIndex As Integer, resultSet As SupplierBrowseDTO)
        SpreadsheetIOAPI.PutValue(Of TItem)(useIndex, Function(x) x.Account, resultSet.AccountCode)
    End Sub


    ''' <summary>
    ''' Each call fetches both lists again, so the grids show current data; suppliers are returned
    ''' before customers.
    ''' </summary>
    Protected Overrides Function GetData() As List(Of IItemSource)

        _suppliersItemSource.Items = FinanceBrowseAPI.GetSuppliers().Select(Function(x) Clone(Of SupplierBrowseDTO)(x)).ToList
        _customersItemSource.Items = FinanceBrowseAPI.GetCustomers().Select(Function(x) Clone(Of CustomerBrowseDTO)(x)).ToList
        Return New List(Of IItemSource) From {_suppliersItemSource, _customersItemSource}
    End Function

    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of CustomerBrowseDTO)) As System.Collections.IList
        Return Nothing
    End Function

    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of SupplierBrowseDTO)) As System.Collections.IList
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies field by field into a new T, so the grid holds browse rows rather than the objects
    ''' the API returned. For example, a supplier from GetSuppliers becomes a SupplierBrowseDTO with
    ''' the same code, name, alpha, four address lines, postcode and telephone. Any other field
    ''' keeps T's default.
    ''' </summary>
    Private Function Clone(Of T As {AccountDownloadDTO, New})(dto As AccountDownloadDTO) As T
        Dim newDTO As T = New T()
        With dto
            newDTO.AccountCode = .AccountCode
            newDTO.Address1 = .Address1
            newDTO.Address2 = .Address2
            newDTO.Address3 = .Address3
            newDTO.Address4 = .Address4
            newDTO.Alpha = .Alpha
            newDTO.Name = .Name
            newDTO.PostCode = .PostCode
            newDTO.Telephone = .Telephone
        End With
        Return newDTO
    End Function


End Class

''' <summary>
''' These empty subclasses give customer and supplier rows distinct types, so the CopyResult and
''' FilterRecord overloads above can tell them apart.
''' </summary>
Public Class CustomerBrowseDTO
    Inherits AccountDownloadDTO

End Class

Public Class SupplierBrowseDTO
    Inherits AccountDownloadDTO

End Class
End Namespace
