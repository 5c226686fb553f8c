' Settlement discount category browse that lists CESettDTO rows from the finance browse API and
' writes the selected category into the current range. Filtering is off because FilterRecord
' returns Nothing, and column setup is left to the inherited simple browse.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Types
Imports Prilelia.IxleVo.Common.Types.Contact
Imports Prilelia.IxleVo.Common.Types.Finance
Imports Prilelia.IxleVo.Common.Types.Resources
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Browse
Public Class SettlementDiscountCategoryBrowse
    Inherits SimpleBrowseBase(Of CESettDTO)

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub
    Private _FinanceBrowseAPI As IFinanceBrowseAPI
#Region "Api to Client Methods"
    Public Property FinanceBrowseAPI As IFinanceBrowseAPI
        Get
            Return _FinanceBrowseAPI
        End Get
        Set(ByVal value As IFinanceBrowseAPI)
            _FinanceBrowseAPI = value
        End Set
    End Property
#End Region
    Protected Overrides Function GetData() As System.Collections.Generic.IList(Of CESettDTO)
        Return FinanceBrowseAPI.GetSettlementDiscountCategories
    End Function

    ''' <summary>
    ''' Only SettCategory is written, into the CurrentRange cell on the given line; no other field
    ''' of the row is copied.
    ''' </summary>
    Protected Overrides Sub CopyResults(ByVal lineIndex As Integer, ByVal resultSet As CESettDTO)
        SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange, resultSet.SettCategory)
    End Sub

    ''' <summary>
    ''' Returns Nothing for any value, so no filtered list is offered.
    ''' </summary>
    Protected Overrides Function FilterRecord(ByVal value As String, ByVal checkValueInItems As System.Collections.Generic.IList(Of CESettDTO)) As System.Collections.IList
        Return Nothing
    End Function
End Class 'SettlementDiscountCategoryBrowse
End Namespace
