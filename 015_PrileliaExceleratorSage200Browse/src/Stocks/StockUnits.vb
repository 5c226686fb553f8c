' Sets up a code-and-name browse for stock units, with the second flag False and an empty second
' column caption.
Namespace Prilelia.Excelerator.Sage200.Browses.Stocks

    Public MustInherit Class StockUnits
        Inherits CodeAndNameItemsBrowse

        Public Sub New()

            MyBase.New(New CodeAndNameBrowseDTO(True, False, "Name", String.Empty, "Stock Units"))

        End Sub

    End Class

End Namespace
