Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Finance

    ''' <summary>
    ''' Base for the analysis code browses: code and description, the code written into the range.
    ''' The range browsed (Code1 to Code6) decides which analysis code's values are listed.
    ''' </summary>
    Public MustInherit Class AnalysisCodesBase

        Inherits SimpleBrowseBase(Of CECenacodeDTO)

        Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Property AnalysisCodeType As analysisCodeType

        ''' <summary>
        ''' The analysis code of the range browsed: Code1 gives EAnalysisA, Code6 EAnalysisF.
        ''' </summary>
        Protected Sub SetAnalysisCode()
            Dim rangeName As String = CurrentRange.PropertyName.FullName()
            AnalysisCodeType = CType(CInt(rangeName.Substring(rangeName.Length - 1)) - 1, analysisCodeType)
        End Sub

        Protected Overrides Sub ConfigureBrowse()
            ItemSource.PropertiesToDisplay = New List(Of ColumnDetails) From {
                ColumnFactory.Create("Code", Function(x) x.Code),
                ColumnFactory.Create("Description", Function(x) x.Description)}
            ItemSource.Caption = "Analysis Codes"
        End Sub

        Protected Overrides Function PrimaryColumnValue(dto As CECenacodeDTO) As String
            Return dto.Code
        End Function

    End Class

End Namespace
