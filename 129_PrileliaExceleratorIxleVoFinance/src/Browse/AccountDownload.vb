' Multi-select account browse that shows code, description and alpha columns and returns the
' account codes the user picked. ConfigureBrowse builds the grid columns and turns multi-selection
' on, and CodeList later reads the selection back in order. Rows are typed as AccountDownloadDTO,
' while the columns are built against AccountBaseDTO.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Types
Imports Prilelia.IxleVo.Common.Types.Contact
Imports Prilelia.IxleVo.Common.Types.Finance
Imports Prilelia.IxleVo.Common.Types.Resources
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Browse
Public MustInherit Class AccountDownload
    Inherits DownloadBrowseBase(Of AccountDownloadDTO)

    Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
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
#End Region    'Api to Client Methods
    Protected Overrides Sub ConfigureBrowse()
        Dim listOfColumnDetails As New List(Of ColumnDetails)

        Dim columnFactory As New ColumnFactory(Of AccountBaseDTO)
        Dim columnDetail As ColumnDetails
        ' Only the Code column gets an explicit width of 100; the other two columns keep whatever
        ' width the factory gives them.
        columnDetail = columnFactory.Create("Code", Function(x) x.AccountCode)
        columnDetail.ColumnWidth = 100
        listOfColumnDetails.Add(columnDetail)
        listOfColumnDetails.Add(columnFactory.Create("Description", Function(x) x.Name))
        listOfColumnDetails.Add(columnFactory.Create("Alpha", Function(x) x.Alpha))

        ItemSource.PropertiesToDisplay = listOfColumnDetails
        ' Both flags are set, allowing and enabling multi-selection, so CodeList can return more
        ' than one code.
        IsMultiSelectionAllowed = True
        UseMultiSelection = True

    End Sub
    Public Overrides Function CodeList() As List(Of String)
        Dim codes As New List(Of String)
        ' The loop runs from 1 to Count and indexes with index - 1, so three selected rows read
        ' items 0, 1 and 2, and an empty selection gives an empty list. Each selected item is cast
        ' to AccountDownloadDTO to reach AccountCode.
        For index As Integer = 1 To Me.ItemSource.SelectedData.Count
            codes.Add(CType(Me.ItemSource.SelectedData(index - 1), AccountDownloadDTO).AccountCode)
        Next
        Return codes
    End Function
End Class 'AccountDownload
End Namespace
