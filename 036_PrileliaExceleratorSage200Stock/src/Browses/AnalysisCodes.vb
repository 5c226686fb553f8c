' Stock-module browse classes that fill lookup lists through an IStockAPI held in a StockAPI
' property, and that property must be set before any GetData runs. Each class inherits from a
' shared finance or nominal browse and overrides only where its rows come from or how it is
' configured. AnalysisCodes also reads the current spreadsheet range to decide which analysis code
' list to fetch.
Imports System.Text.RegularExpressions
Imports Prilelia.Excelerator.Sage200.Browses.NL
Imports Prilelia.Excelerator.Sage200.Finance.BaseBrowses
Imports Prilelia.Excelerator.Sage200.Finance
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Stock.Browses

    Public Class AnalysisCodes
        Inherits AnalysisCodesBaseBrowse

        Public Property StockAPI As IStockAPI

        Protected Overrides Function GetData() As IList(Of DTO.Base.CodeAndNameDTO)

            ' Runs before the lookup so that ItemSource is in place when its Caption is written
            ' below.
            SetItemSource()
            Dim rx As New Regex("\d+")
            ' The first run of digits in the range's property name selects the list, so
            ' "AnalysisCode7" requests list 7; the name must contain digits for CInt to succeed.
            Dim ret = StockAPI.GetAnalysisCodes(CInt(rx.Match(CurrentRange.PropertyName.Name).Value))

            ' A null or empty result leaves the caption as it was; otherwise the caption shows the
            ' first returned code.
            If ret IsNot Nothing AndAlso ret.Count > 0 Then
                ItemSource.Caption = ret(0).Code
            End If

            Return ret

        End Function

    End Class

    Public Class CostCentres
        Inherits Prilelia.Excelerator.Sage200.Browses.NL.CostCentres
        Public Property StockAPI As IStockAPI
        Public Property Excelerator As Prilelia.Excelerator.Core.ExceleratorBase

        Protected Overrides Function GetData() As IList(Of DTO.Base.CodeAndNameDTO)
            Return StockAPI.GetCostCentres
        End Function

        Protected Overrides Sub ConfigureBrowse()
            MyBase.ConfigureBrowse()
            ' Runs after the base configuration so that it overrides any multi-selection setting
            ' made there.
            IsMultiSelectionAllowed = False
        End Sub

    End Class

    Public Class CountryBrowse
        Inherits CountryCodesBaseBrowse
        Public Property StockAPI As IStockAPI
        Protected Overrides Function GetData() As IList(Of DTO.Base.CodeAndNameDTO)
            Return StockAPI.GetCountries
        End Function
    End Class

    Public Class Departments
        Inherits Prilelia.Excelerator.Sage200.Browses.NL.Departments
        Public Property StockAPI As IStockAPI
        Public Property Excelerator As Prilelia.Excelerator.Core.ExceleratorBase
        Protected Overrides Function GetData() As IList(Of DTO.Base.CodeAndNameDTO)
            Return StockAPI.GetDepartments
        End Function
    End Class

    Public Class TaxRates
        Inherits Prilelia.Excelerator.Sage200.Finance.TaxCodesBrowseBaseGeneric(Of Prilelia.Sage200.Finance.Server.Types.StockDto)

        Public Property StockAPI As IStockAPI

        Protected Overrides Function GetData() As IList(Of Prilelia.Sage200.Finance.Server.Types.TaxCodeDTO)
            Return StockAPI.GetTaxRates
        End Function


    End Class

End Namespace
