' Sets up the tax code browse on the select-name variant of the code-and-name base, captioning its
' columns Rate and Description.
Namespace Prilelia.Excelerator.Sage200.Browses

    Public MustInherit Class TaxCodes
        Inherits CodeAndNameItemsSelectNameBrowse

        Public Sub New()

            MyBase.New(New CodeAndNameBrowseDTO(True, True, "Rate", "Description", "Tax Codes"))

        End Sub

    End Class

End Namespace
