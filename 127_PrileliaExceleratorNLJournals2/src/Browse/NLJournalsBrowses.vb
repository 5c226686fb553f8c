Imports Prilelia.Excelerator.Shared.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Browse

    ''' <summary>The journal header's analysis codes (the range's last digit names the code, 1 to 3).</summary>
    Public Class NLHeaderAnalysisCodes
        Inherits Prilelia.Excelerator.IxleVo.Browse.Finance.AnalysisCodesBase

        ''' <summary>
        ''' The browse parameters go to the base unchanged.
        ''' </summary>
        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' This must be set before GetData runs, because GetData calls it with no check.
        ''' </summary>
        Public Property NLJournalsBrowseAPI As INLJournalsBrowseAPI

        Protected Overrides Function GetData() As IList(Of CECenacodeDTO)
            ' SetAnalysisCode runs first so AnalysisCodeType matches the current range before the
            ' header codes for that type are requested.
            SetAnalysisCode()
            Return NLJournalsBrowseAPI.GetNLHeaderAnalysisCodes(AnalysisCodeType)
        End Function
    End Class

    ''' <summary>The journal line's analysis codes (the range's last digit names the code, 1 to 3).</summary>
    Public Class NLDetailAnalysisCodes
        Inherits Prilelia.Excelerator.IxleVo.Browse.Finance.AnalysisCodesBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' This must be set before GetData runs, because GetData calls it with no check.
        ''' </summary>
        Public Property NLJournalsBrowseAPI As INLJournalsBrowseAPI

        Protected Overrides Function GetData() As IList(Of CECenacodeDTO)
            ' SetAnalysisCode runs first so AnalysisCodeType matches the range; the line's codes
            ' come from a separate API call than the header's.
            SetAnalysisCode()
            Return NLJournalsBrowseAPI.GetNLDetailAnalysisCodes(AnalysisCodeType)
        End Function
    End Class

    ''' <summary>The journal's action: standard, recurring or reversing (the server's YearIndicator check).</summary>
    Public Class ActionIndicatorBrowse
        Inherits IxleVo.Finance.Browse.SimpleCodeDescBrowsesBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' The fixed list has three codes and needs no server call: STD, REC and REV.
        ''' </summary>
        Protected Overrides Function GetData() As IList(Of CECenacodeDTO)
            Return New List(Of CECenacodeDTO) From {
                New CECenacodeDTO With {.Code = "STD", .Description = "Standard"},
                New CECenacodeDTO With {.Code = "REC", .Description = "Recurring"},
                New CECenacodeDTO With {.Code = "REV", .Description = "Reversing"}}
        End Function
    End Class

    ''' <summary>The journal's year: blank for the current year, or next year, opening balance, adjustment.</summary>
    Public Class YearIndicatorBrowse
        Inherits IxleVo.Finance.Browse.SimpleCodeDescBrowsesBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' Only N, O and A are rows of the list. The blank current-year value is not one of them.
        ''' </summary>
        Protected Overrides Function GetData() As IList(Of CECenacodeDTO)
            Return New List(Of CECenacodeDTO) From {
                New CECenacodeDTO With {.Code = "N", .Description = "Next year"},
                New CECenacodeDTO With {.Code = "O", .Description = "Opening balance"},
                New CECenacodeDTO With {.Code = "A", .Description = "Adjustment"}}
        End Function
    End Class
End Namespace
