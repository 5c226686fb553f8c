Imports Prilelia.IxleVo.Finance.Types.CB
Imports Prilelia.IxleVo.Finance.Types.Data

Namespace Browse
''' <summary>
''' The company's cash book banks (ICBReceiptsBrowseAPI.GetBanks); the chosen bank's account is
''' written to the range browsed.
''' </summary>
Public Class CBBank
    Inherits SimpleBrowseBase(Of CBBankDTO)

    ''' <summary>
    ''' Passes the browse parameters straight to SimpleBrowseBase.
    ''' </summary>
    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    ''' <summary>
    ''' GetData calls this API without a check, so it has to be set before the browse loads its
    ''' banks.
    ''' </summary>
    Public Property CBReceiptsBrowseAPI As ICBReceiptsBrowseAPI

    Protected Overrides Sub ConfigureBrowse()
        Dim columnFactory As New ColumnFactory(Of CBBankDTO)
        ' These are display columns only. CopyResults uses the Account column alone, so Name and
        ' Currency help the user choose but never reach the sheet.
        ItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
            columnFactory.Create("Account", Function(x) x.Account),
            columnFactory.Create("Name", Function(x) x.Name),
            columnFactory.Create("Currency", Function(x) x.Currency)}
        ' Only one bank can be picked per browse, so CopyResults writes a single account into the
        ' range.
        IsMultiSelectionAllowed = False
    End Sub

    Protected Overrides Function GetData() As IList(Of CBBankDTO)
        Return CBReceiptsBrowseAPI.GetBanks()
    End Function

    Protected Overrides Sub CopyResults(ByVal useIndex As Integer, ByVal resultSet As CBBankDTO)
        ' Writes the account to CurrentRange at the row that useIndex gives.
        SpreadsheetIOAPI.PutValue(useIndex, CurrentRange, resultSet.Account)
    End Sub
End Class
End Namespace
