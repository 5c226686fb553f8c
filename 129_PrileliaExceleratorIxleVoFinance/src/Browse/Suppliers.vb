' Provides a browse over supplier accounts. GetData fetches the supplier list from
' FinanceBrowseAPI, FilterRecord narrows it by account code, and CopyResults writes the chosen
' account into row useIndex of the TItem sheet. FinanceBrowseAPI is dereferenced without a check,
' so it must be assigned before GetData runs.
Imports Prilelia.Excelerator.IxleVo.Browse.PL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Browse
Public Class Suppliers(Of TItem As {FinancialTransItemDTO})
    Inherits SuppliersBase

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    
    Public Property FinanceBrowseAPI As IFinanceBrowseAPI

    'Property choice for showing Name and address columns if address is being used
    Public Property UseAddress As Boolean = True
    
    ''' <summary>
    ''' The base copy runs first. Then the account code and name are written, followed by the four
    ''' address lines only when UseAddress is true, which is the default.
    ''' </summary>
    Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As AccountDownloadDTO)
        MyBase.CopyResults(useIndex, resultSet)

        SpreadsheetIOAPI.PutValue(Of TItem)(useIndex, Function(x) x.Account, resultSet.AccountCode)
        SpreadsheetIOAPI.PutValue(Of TItem)(useIndex, Function(x) x.Name, resultSet.Name)
        ' When UseAddress is false, the Address1 to Address4 columns are left exactly as they
        ' were.
        If Me.UseAddress Then
            SpreadsheetIOAPI.PutValue(Of TItem)(useIndex, Function(x) x.Address1, resultSet.Address1)
            SpreadsheetIOAPI.PutValue(Of TItem)(useIndex, Function(x) x.Address2, resultSet.Address2)
            SpreadsheetIOAPI.PutValue(Of TItem)(useIndex, Function(x) x.Address3, resultSet.Address3)
            SpreadsheetIOAPI.PutValue(Of TItem)(useIndex, Function(x) x.Address4, resultSet.Address4)
        End If
    End Sub
    
    Protected Overrides Function GetData() As IList(Of AccountDownloadDTO)
        Return Me.FinanceBrowseAPI.GetSuppliers()
    End Function
    
    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of AccountDownloadDTO)) As IList
        ' Matching is an ordinal, case-sensitive substring test on AccountCode against the trimmed
        ' input, so " 10 " matches "A100" but "a1" does not.
        Return checkValueInItems.Where(Function(c) c.AccountCode.Contains(value.Trim)).ToList

    End Function
End Class
End Namespace
