' Sets up a code-and-name browse for product groups, passing both flags as True along with its
' column captions and browse caption.
Namespace Prilelia.Excelerator.Sage200.Browses.Stocks

    Public MustInherit Class ProductGroups
        Inherits CodeAndNameItemsBrowse

        Public Sub New()

            MyBase.New(New CodeAndNameBrowseDTO(True, True, "Product Group Code", "Name", "Product Groups"))

        End Sub

    End Class

End Namespace
