' Supplies tax codes to the inherited tax code browse from the trader API held in TraderAPI.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Excelerator.Sage200.Finance.BaseBrowses
Imports Prilelia.Sage200.Finance.Types


Namespace Prilelia.Excelerator.Sage200.Finance.Browses

    Public Class TaxCodes
        Inherits Global.Prilelia.Excelerator.Sage200.Browses.TaxCodes


        ''' <summary>
        ''' The caller assigns this, and GetData reads it directly, so it must be set first.
        ''' </summary>
        Public Property TraderAPI As ITraderAPI

        Protected Overrides Function GetData() As IList(Of CodeAndNameDTO)
            Return TraderAPI.GetTaxCodes()
        End Function

    End Class

End Namespace
