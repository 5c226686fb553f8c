' Configures the NLPCDownload base for cost centres. Rows come from the cost centre browse API's
' download list, multi-selection is switched on with a download caption, and DownloadType reports
' the code CC.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.DTO.Base

Public Class CostCentreDownload
    Inherits IxleVo.Finance.Browse.NLPCDownload(Of CostCentreDownloadDTO)

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    ''' <summary>
    ''' GetData dereferences this property directly, so it must be set before data is loaded.
    ''' </summary>
    Public Property CostCentreBrowseAPI As ICostCentreBrowseAPI


    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of CostCentreDownloadDTO)) As System.Collections.IList

        Return Nothing

    End Function


    Protected Overrides Function GetData() As IList(Of CostCentreDownloadDTO)

        Return CostCentreBrowseAPI.GetDataForDownload().ToList

    End Function

    Protected Overrides Sub ConfigureBrowse()

        IsMultiSelectionAllowed = True
        UseMultiSelection = True

        ItemSource.Caption = "Download Cost Centre"

    End Sub

    Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As CostCentreDownloadDTO)

    End Sub

    ''' <summary>
    ''' CC is the type code this download reports to its base; PostingCodeDownload reports PC
    ''' instead.
    ''' </summary>
    Protected Overrides ReadOnly Property DownloadType As String
        Get
            Return "CC"
        End Get
    End Property

End Class
