' Maps the properties of a stock DTO to stock browse schema field names, and checks whether every
' range in the current spreadsheet range group has a mapping. StockStockBrowse reads its mappings
' from StockRangeToFieldMappings, which rebuilds the whole dictionary on each call. The row
' helpers read the size of range group 1 from SpreadsheetIOAPI, so they depend on the range group
' status being filled in first.
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Helpers
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Sage200.Finance
Imports Prilelia.Excelerator.Sage200.Finance.Types
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.Excelerator.Utilities
Imports Prilelia.Sage200.Finance
Imports Prilelia.Sage200.Finance.Server.Types.BrowseSchema

Namespace Prilelia.Excelerator.Sage200.Stock

    ''' <summary>
    ''' Stock-item browse whose field mappings come from StockRangeToFieldMappings and whose row
    ''' figures come from range group 1.
    ''' </summary>
    Public Class StockStockBrowse
        Inherits NewStockBrowse

#Region " Properties "
        ''' <summary>
        ''' Each read builds a new dictionary, so callers that look up many keys should read it once
        ''' into a local variable.
        ''' </summary>
        Protected Overrides ReadOnly Property RangesAndFieldsToPopulate As Dictionary(Of String, String)
            Get
                Dim RangeToFieldMappings As New StockRangeToFieldMappings()
                Return RangeToFieldMappings.GetStockViewMappings
            End Get

        End Property

        ''' <summary>
        ''' True only when group 1 exists and holds at least two rows; a missing group counts as a
        ''' single row, not an error.
        ''' </summary>
        Private ReadOnly Property HasMultipleRows As Boolean
            Get
                With SpreadsheetIOAPI.RangeGroupStatus
                    If .GroupSizes.ContainsKey(1) Then
                        Return .GroupSizes(1) > 1
                    Else
                        Return False
                    End If
                End With
            End Get
        End Property

        ''' <summary>
        ''' Returns 0 when group 1 is absent, so callers cannot tell a missing group from an empty
        ''' one.
        ''' </summary>
        Private ReadOnly Property RowCount As Integer
            Get
                If SpreadsheetIOAPI.RangeGroupStatus.GroupSizes.ContainsKey(1) Then
                    Return SpreadsheetIOAPI.RangeGroupStatus.GroupSizes(1)
                Else
                    Return 0
                End If
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Returns False at the first range whose full property name has no mapping, and True when
        ''' every range is mapped or the status list is empty.
        ''' </summary>
        Protected Function AreAllRangesMapped() As Boolean
            ' The property is read once here because each read rebuilds all the mappings.
            Dim map = RangesAndFieldsToPopulate
            For Each rs As RangeStatus In SpreadsheetIOAPI.RangeGroupStatus.StatusList
                Select Case rs.PropertyName.Name

                    ' These four are matched by short name, so they are skipped however they are
                    ' qualified.
                    Case "StockDefaultNominalCode", _
                         "RevenueDefaultNominalCode", _
                         "IssuesDefaultNominalCode", _
                         "AccruedReceiptsDefaultNominalCode"

                        'do nothing these are handled in the nominal browse.
                    Case Else
                        ' The lookup uses the full property name, which must match the keys built
                        ' by GetStockViewMappings.
                        If Not map.ContainsKey(rs.PropertyName.FullName()) Then
                            Return False
                        End If
                End Select
            Next
            Return True
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Holds the fixed table that links stock DTO properties to browse field names.
    ''' </summary>
    Public Class StockRangeToFieldMappings

        ''' <summary>
        ''' Keys come from the property expressions and values are schema constants or literal field
        ''' names; Dictionary.Add throws on a repeated key, so each property may be added only once.
        ''' </summary>
        Public Function GetStockViewMappings() As Dictionary(Of String, String)
            Dim ret As New Dictionary(Of String, String)

            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.Code)), StockItemSchema.Code)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.Description)), StockItemSchema.Description)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.Name)), StockItemSchema.Name)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.Manufacturer)), "Manufacturer")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.PartNumber)), "PartNumber")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.ProductGroupCode)), "ProductGroupCode")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.StockUnit)), StockItemSchema.StockUnitName)
            ' TaxCodeShort feeds the TaxCode field and TaxCode feeds the TaxCodeDescription field,
            ' so the two pairs cross over.
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.TaxCodeShort)), StockItemSchema.TaxCode)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.TaxCode)), StockItemSchema.TaxCodeDescription)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.AllowSalesOrders)), "AllowSalesOrder")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.UseItemDescriptiononOrdersandInvoices)), "UseDescriptionOnDocs")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.AverageBuyingPrice)), "AverageBuyingPrice")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.CommodityCode)), "CommodityCode")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.Weight)), "Weight")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.StockTakeCyclePeriod)), "StockTakeCyclePeriod")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.SuppressMassOnDeclaration)), "SuppressNetMass")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.CountryOfOrigin)), StockItemSchema.CountryOfOrigin)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.UseReverseChargeVATRules)), "UseReverseChargeVATRules")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.UseSupplimentaryUnits)), StockItemSchema.UsesSupplementaryUnit)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.SupplementaryUnitRatio)), "SupplementaryUnitConversionRatio")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.Status)), "StockItemStatusName")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.SingleBatch)), "SaleFromSingleBatch")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.AllowDuplicateNumbers)), "AllowDuplicateNumbers")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.UsesAlternativeRef)), "UsesAlternativeRef")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.UsesSellByDates)), "UsesSellByDate")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.UsesUseByDates)), "UsesUseByDate")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.CommentDespatchNote)), "DefaultDespatchNoteComment")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.CommentPickingList)), "DefaultPickingListComment")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.LabelPrintingOptions)), "LabelPrintingType")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.ShelfLife)), "ShelfLife")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.ShelfLifeType)), "ShelfLifeType")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.TraceableType)), "TraceableTypeName")
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.AutomaticNumberGeneration)), "AutoGenerateOptionType")

            'SalesNominalCode
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.RevenueDefaultNominalCode.AccountReference)), StockItemSchema.SalesNominalCode)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.RevenueDefaultNominalCode.Department)), StockItemSchema.SalesNominalDepartment)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.RevenueDefaultNominalCode.CostCentre)), StockItemSchema.SalesNominalCostCentre)

            'stock nominal
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.StockDefaultNominalCode.AccountReference)), StockItemSchema.StockNominalCode)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.StockDefaultNominalCode.Department)), StockItemSchema.StockNominalDepartment)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.StockDefaultNominalCode.CostCentre)), StockItemSchema.StockNominalCostCentre)

            'issue nominal
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.IssuesDefaultNominalCode.AccountReference)), StockItemSchema.IssuesNominalCode)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.IssuesDefaultNominalCode.Department)), StockItemSchema.IssuesNominalDepartment)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.IssuesDefaultNominalCode.CostCentre)), StockItemSchema.IssuesNominalCostCentre)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.IssuesDefaultNominalCode.Description)), StockItemSchema.IssuesNominalDescription)

            'Accrued receipts nominal
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.AccruedReceiptsDefaultNominalCode.AccountReference)), StockItemSchema.AccruedReceiptsNominalCode)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.AccruedReceiptsDefaultNominalCode.Department)), StockItemSchema.AccruedReceiptsDepartment)
            ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.AccruedReceiptsDefaultNominalCode.CostCentre)), StockItemSchema.AccruedReceiptsCostCentre)

            'Sales Analysis codes
            For i As Integer = 1 To 20
                ' The name of AnalysisCode1 is rewritten for each i, so i = 12 gives
                ' "AnalysisCode12" mapped to "AnalysisCode12"; Replace changes every "1" in the
                ' name, so the name must contain no other "1".
                ret.Add(Utils.GetFullPropertyName(Of Server.Types.StockDto)(Function(x) (x.AnalysisCodes.AnalysisCode1)).Replace("1", CStr(i)), String.Format("AnalysisCode{0}", i))

            Next
            ' The table holds 33 plain fields, 13 nominal sub-fields and 20 analysis codes, 66
            ' entries in all.
            Return ret
        End Function

    End Class

End Namespace
