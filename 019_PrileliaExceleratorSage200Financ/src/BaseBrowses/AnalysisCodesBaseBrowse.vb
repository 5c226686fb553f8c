' Abstract browse over analysis codes that, for each chosen code, writes the code's Name into the
' sheet at the given row, in the column named by the current range's RangeName.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Excelerator.Shared

Namespace Prilelia.Excelerator.Sage200.Finance.BaseBrowses
    Public MustInherit Class AnalysisCodesBaseBrowse : Inherits CodeAndNameItemsBrowse
        Public Sub New()
            MyBase.New(New Browses.CodeAndNameBrowseDTO(True, True, "", "Description", "Analysis Codes"))
        End Sub

        Protected Overrides Sub CopyResults(ByVal lineIndex As Integer, ByVal resultSet As CodeAndNameDTO)
            SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange.RangeName, resultSet.Name)
        End Sub

    End Class
End Namespace
