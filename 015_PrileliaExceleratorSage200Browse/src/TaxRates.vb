' Sets up a code-and-name browse for tax rates, with the first flag False and columns captioned
' Rate and Description.
Namespace Prilelia.Excelerator.Sage200.Browses

    Public MustInherit Class TaxRates
        Inherits CodeAndNameItemsBrowse

        Public Sub New()

            MyBase.New(New CodeAndNameBrowseDTO(False, True, "Rate", "Description", "Tax Rates"))

        End Sub

    End Class

End Namespace
