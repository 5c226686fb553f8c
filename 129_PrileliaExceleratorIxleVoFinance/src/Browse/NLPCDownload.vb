' Generic multi-row download browse over NLPCDownloadDTO rows that returns the selected codes
' instead of writing cells. CopyResults is empty, DownloadType must be supplied by subclasses, and
' CodeList collects the Code of each selected row.
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Types
Imports Prilelia.IxleVo.Common.Types.Contact
Imports Prilelia.IxleVo.Common.Types.Finance
Imports Prilelia.IxleVo.Common.Types.Resources
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Browse
Public MustInherit Class NLPCDownload(Of TDownloadDTO As NLPCDownloadDTO)
    Inherits DownloadBrowseBase(Of TDownloadDTO)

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
#End Region
    ''' <summary>
    ''' Left empty, so picking a row writes nothing to the sheet; results leave only through
    ''' CodeList.
    ''' </summary>
    Protected Overrides Sub CopyResults(ByVal lineIndex As Integer, ByVal resultSet As TDownloadDTO)
    End Sub
    Protected MustOverride ReadOnly Property DownloadType() As String
    ''' <summary>
    ''' Reads the selected items in order, with index - 1 mapping the 1-based loop onto the 0-based
    ''' list; when nothing is selected the result is an empty list.
    ''' </summary>
    Public Overrides Function CodeList() As List(Of String)
        Dim codes As New List(Of String)
        For index As Integer = 1 To Me.ItemSource.SelectedData.Count
            codes.Add(CType(Me.ItemSource.SelectedData(index - 1), TDownloadDTO).Code)
        Next
        Return codes
    End Function
End Class 'NLPCDownload
End Namespace
