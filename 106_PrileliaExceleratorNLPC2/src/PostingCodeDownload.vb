' Configures the NLPCDownload base for posting codes. Rows come from the posting code browse API's
' download list, multi-selection is switched on with a download caption, and DownloadType reports
' the code PC.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.DTO.Base

Public Class PostingCodeDownload
    Inherits IxleVo.Finance.Browse.NLPCDownload(Of PostingCodeDownloadDTO)

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub
    ''' <summary>
    ''' The Dependency attribute marks this property to be filled from outside. GetData uses it
    ''' without a null check.
    ''' </summary>
    <Dependency()> _
    Public Property PostingCodeBrowseAPI As IPostingCodeBrowseAPI

    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of PostingCodeDownloadDTO)) As System.Collections.IList

        Return Nothing

    End Function

    Protected Overrides Function GetData() As IList(Of PostingCodeDownloadDTO)

        Return PostingCodeBrowseAPI.GetDataForDownload().ToList

    End Function

    Protected Overrides Sub ConfigureBrowse()

        IsMultiSelectionAllowed = True
        UseMultiSelection = True

        ItemSource.Caption = "Download Posting Code"

    End Sub

    Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As PostingCodeDownloadDTO)

    End Sub

    ''' <summary>
    ''' PC is the type code this download reports to its base; CostCentreDownload reports CC
    ''' instead.
    ''' </summary>
    Protected Overrides ReadOnly Property DownloadType As String
        Get
            Return "PC"
        End Get
    End Property

End Class
