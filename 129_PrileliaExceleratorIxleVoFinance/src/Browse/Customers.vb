' Customer browse that loads accounts from the finance browse API, filters them by account code,
' and writes the chosen account into a sheet row. TItem decides which transaction item properties
' receive the values. CopyResults writes the account code and name, plus four address lines when
' UseAddress is on. FinanceBrowseAPI must be assigned before GetData runs.
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Types
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.IxleVo.Common.Types.Finance
Imports Prilelia.IxleVo.Common.Types.Resources
Imports Prilelia.IxleVo.Common.Types.Contact
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Browse
Public Class Customers(Of TItem As FinancialTransItemDTO)
    Inherits Prilelia.Excelerator.IxleVo.Browse.SL.CustomersBase

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    Private _FinanceBrowseAPI As IFinanceBrowseAPI
    ''' <summary>
    ''' Defaults to True, so address lines are written unless a caller switches this off.
    ''' </summary>
    Private _UseAddress As Boolean = True

#Region "Api to Client Methods"
    Public Property FinanceBrowseAPI As IFinanceBrowseAPI
        Get
            Return _FinanceBrowseAPI
        End Get
        Set(ByVal value As IFinanceBrowseAPI)
            _FinanceBrowseAPI = value
        End Set
    End Property

    Public Property UseAddress As Boolean
        Get
            Return _UseAddress
        End Get
        Set(ByVal value As Boolean)
            _UseAddress = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Each PutValue names its target through a lambda on TItem, so the cell for useIndex is chosen
    ''' by property rather than by column position.
    ''' </summary>
    Protected Overrides Sub CopyResults(ByVal useIndex As Integer, ByVal resultSet As AccountDownloadDTO)
        With SpreadsheetIOAPI
            .PutValue(useIndex, Function(x As TItem) x.Account, resultSet.AccountCode)
            .PutValue(useIndex, Function(x As TItem) x.Name, resultSet.Name)
            ' When UseAddress is False, the row's address cells are left as they were, not
            ' cleared.
            If UseAddress Then
                .PutValue(useIndex, Function(x As TItem) x.Address1, resultSet.Address1)
                .PutValue(useIndex, Function(x As TItem) x.Address2, resultSet.Address2)
                .PutValue(useIndex, Function(x As TItem) x.Address3, resultSet.Address3)
                .PutValue(useIndex, Function(x As TItem) x.Address4, resultSet.Address4)
            End If
        End With
    End Sub
    Protected Overrides Function GetData() As System.Collections.Generic.IList(Of AccountDownloadDTO)
        Return FinanceBrowseAPI.GetCustomers
    End Function

    ''' <summary>
    ''' Matches on account code only, not on name; the trimmed value must appear as a case-sensitive
    ''' substring, so "C10" finds both "C100" and "AC10".
    ''' </summary>
    Protected Overrides Function FilterRecord(ByVal value As String, ByVal checkValueInItems As System.Collections.Generic.IList(Of AccountDownloadDTO)) As System.Collections.IList
        Return (From item In checkValueInItems
                Where item.AccountCode.Contains(value.Trim)).ToList
    End Function
End Class 'Customers
End Namespace
