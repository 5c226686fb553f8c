' Supplies code-and-name lists for component replenishments, recommendation locations and
' replenishment rules, each method choosing at call time between a portal call when Sage is online
' and a direct server call otherwise.
Imports Prilelia.Sage200.Finance.Types.Stock
Imports Prilelia.Sage200.Manufacturing.Server
Imports Prilelia.Sage200Enterprise.Stock
Imports Prilelia.DTO.Base

Public Class ManufacturingAPI
    Inherits StockAPIBase(Of ManufacturingServerAPI)
    Implements IManufacturingAPI

#Region "Public Methods"

    Public Function GetComponentReplenishments() As List(Of CodeAndNameDTO) Implements IManufacturingAPI.GetComponentReplenishments
        ' The online check runs on every call, so a change in state applies from the next request.
        If SageDetailsProvider.IsSageOnline Then
            ' NameOf keeps this method-name string in step with the server member if it is
            ' renamed; Nothing is passed as the last argument.
            Return GetPortalObject.CallMethod(BusinessServerAPI,
                            NameOf(ManufacturingServerAPI.GetComponentReplenishments), Nothing)
        Else
            ' The offline path calls the same server method directly, so both branches must change
            ' together.
            Return BusinessServerAPI.GetComponentReplenishments()
        End If
    End Function

    Public Function GetRecommendationLocations() As List(Of CodeAndNameDTO) Implements IManufacturingAPI.GetRecommendationLocations
        If SageDetailsProvider.IsSageOnline Then
            Return GetPortalObject.CallMethod(BusinessServerAPI,
                            NameOf(ManufacturingServerAPI.GetRecommendationLocations), Nothing)
        Else
            Return BusinessServerAPI.GetRecommendationLocations
        End If
    End Function

    Public Function GetReplenishmentRules() As List(Of CodeAndNameDTO) Implements IManufacturingAPI.GetReplenishmentRules
        If SageDetailsProvider.IsSageOnline Then
            Return GetPortalObject.CallMethod(BusinessServerAPI,
                            NameOf(ManufacturingServerAPI.GetReplenishmentRules), Nothing)
        Else
            Return BusinessServerAPI.GetReplenishmentRules
        End If
    End Function

#End Region

End Class
