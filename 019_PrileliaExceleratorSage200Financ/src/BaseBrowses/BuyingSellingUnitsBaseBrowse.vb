' Abstract browse over buying and selling units that writes each chosen item's Name at the given
' row, addressing the column by the current range's full property name rather than by its range
' name.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Excelerator.Shared

Namespace Prilelia.Excelerator.Sage200.Finance.BaseBrowses
    Public MustInherit Class BuyingSellingUnitsBaseBrowse : Inherits CodeAndNameItemsBrowse
        Public Sub New()
            MyBase.New(New Browses.CodeAndNameBrowseDTO(False, True, "", "Unit", "Selling Units"))
        End Sub

        Protected Overrides Sub CopyResults(ByVal lineIndex As Integer, ByVal resultSet As CodeAndNameDTO)
            SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange.PropertyName.FullName, resultSet.Name)
        End Sub

    End Class
End Namespace
