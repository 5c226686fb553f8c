' Lists discount and surcharge types by asking the sales order API held in OrderAPI for
' code-and-name pairs.
Option Explicit On
Option Strict On

Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Browses

    Public Class DiscountSurchargeTypesBrowse

        Inherits CodeAndNameItemsBrowse

        ''' <summary>
        ''' The caller sets this after construction, and GetData reads it without a check, so it
        ''' must be assigned first.
        ''' </summary>
        Public Property OrderAPI As SalesOrder.ISalesOrderAPI

        Public Sub New()

            MyBase.New(New CodeAndNameBrowseDTO(False, True, String.Empty, "Type", "Discount or Surcharge"))

        End Sub

        Protected Overrides Function GetData() As IList(Of CodeAndNameDTO)
            Return OrderAPI.GetDiscountAndSurcharge()
        End Function

    End Class

End Namespace
