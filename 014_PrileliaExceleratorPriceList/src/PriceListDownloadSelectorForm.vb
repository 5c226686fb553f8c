' Shows the price list selector modally over the SOP and POP rows the caller supplies. Because the
' rows are the caller's own objects, their IsSelected flags after ShowDialog returns carry the
' choice.
Imports Prilelia.Excelerator.Forms
Imports Prilelia.IxleVo.Finance.Types.PriceList
Public Class PriceListDownloadSelectorForm
    Inherits ExceleratorBaseForm

    Public Sub ShowPriceListSelector(ByVal sopPriceLists As List(Of PriceListDownload), ByVal popPriceLists As List(Of PriceListDownload), ByVal title As String)
        Dim viewModel As New PriceListDownloadSelectorViewModel(AddressOf Me.Close)
        lblTitle.Text = title

        viewModel.SOPDownloadPriceLists = sopPriceLists
        viewModel.POPDownloadPriceLists = popPriceLists

        PriceListSelectorDownload1.DataContext = viewModel

        Me.ShowDialog()
    End Sub


    ''' <summary>
    ''' Closing the window goes through Cancel, which clears every selection.
    ''' </summary>
    Protected Overrides Sub ProcessCloseSelected()
        Dim viewModel As PriceListDownloadSelectorViewModel = DirectCast(PriceListSelectorDownload1.DataContext, PriceListDownloadSelectorViewModel)

        viewModel.OnCancel(Nothing)
    End Sub

End Class
