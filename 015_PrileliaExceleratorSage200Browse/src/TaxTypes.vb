' Sets up a code-and-name browse for tax types, with the first flag False and columns captioned
' Tax Type and Description.
Namespace Prilelia.Excelerator.Sage200.Browses

    Public MustInherit Class TaxTypes
        Inherits CodeAndNameItemsBrowse

        Public Sub New()

            MyBase.New(New CodeAndNameBrowseDTO(False, True, "Tax Type", "Description", "Tax Types"))

        End Sub

    End Class

End Namespace
