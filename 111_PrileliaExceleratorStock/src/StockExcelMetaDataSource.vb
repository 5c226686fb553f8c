' Defines how stock records are laid out on an Excel sheet: which StockDTO properties become
' columns, which heading group each column sits under, what caption it shows, which browser it
' offers and which range name it carries. Its one method, DefineExcelMetadata, fills the metadata
' object it receives in three steps. It rebuilds the list of heading groups, then registers every
' field through a lambda selector, then names Warehouse and Product as the key columns. Browsers
' come from outside through the IBrowse properties and are read while that method runs, so they
' must be assigned before it is called.
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.Excelerator.IxleVo.Finance

''' <summary>
''' Adds no state of its own beyond the browser properties. All of its behaviour is in the
''' DefineExcelMetadata override, which the base class type MasterExcelMetaDataSourceBase(Of
''' StockBaseDTO) exposes as Protected Overridable.
''' </summary>
Public Class StockExcelMetaDataSource
    Inherits MasterExcelMetaDataSourceBase(Of StockBaseDTO)

    ''' <summary>
    ''' Browser for the EC Details "Statistics Indicator" column. Within this class every IBrowse
    ''' property here is read only inside DefineExcelMetadata, where its current reference is
    ''' assigned to the field. If a property is still Nothing at that moment, the field receives
    ''' Nothing. Reassigning the property afterwards does not reach fields that were already
    ''' registered.
    ''' </summary>
    Public Property StatisticsIndicatorBrowse() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Read only by the Packaging column under Dimensions.
    ''' </summary>
    Public Property Packages() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Shared by all six product group columns. A to C are direct StockDTO properties, and D to F
    ''' are reached through Stockxpg. All six hold the same browser reference.
    ''' </summary>
    Public Property ProductGroup() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Shared by the ten Alternatives columns, Alternatives01 to Alternatives10, in the
    ''' Supersessions &amp; Alternatives group.
    ''' </summary>
    Public Property Alternative() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Read only by the ReplenishCategory column in Inventory Policy.
    ''' </summary>
    Public Property ReplenishCategories() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Given to NominalKey, which is captioned "Sales G/L Category". The property name does not
    ''' match the field name, so look for the caption when tracing where this browser ends up.
    ''' </summary>
    Public Property SalesGLCategories() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Read only by BinNumber, the one bin column.
    ''' </summary>
    Public Property StockBin() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Given to both key columns, Warehouse and Product, so the two key cells offer the same
    ''' browser object.
    ''' </summary>
    Public Property StockCodes() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Given to AnalysisXRef, which is shown as "Stock G/L Category" in Ledger Details.
    ''' </summary>
    Public Property StockGLCategories() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Read only by UnitCode, the "Stock Unit" column in Unit Details.
    ''' </summary>
    Public Property StockUnits() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Shared by Supplier ("Preferred Supplier") and LastSupplier ("Last Supplier") in Inventory
    ''' Policy.
    ''' </summary>
    Public Property Suppliers() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Read only by StockVatType, captioned "VAT Type".
    ''' </summary>
    Public Property VATTypes() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Shared by the two date columns that take a browser, SupersessionDate and LastRevalue.
    ''' StockDate in the download status group is registered without one.
    ''' </summary>
    Public Property DateBrowse() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Assigned to the DTO field that has the same name, x.Supersession. Inside the With block, the
    ''' bare name Supersession on the right of BrowseObject means this class property, not the DTO's
    ''' value.
    ''' </summary>
    Public Property Supersession() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Read only by ExpRevCode, the single Project Accounting column.
    ''' </summary>
    Public Property ExpenseCodeBrowse() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Given to StandardBuyingUnit, whose range name is "BuyingUnit".
    ''' </summary>
    Public Property StandardBuyingUnits() As Prilelia.Excelerator.Types.Interfaces.IBrowse
    ''' <summary>
    ''' Given to DespatchUnits, not to a field named like the property. StandardSellingUnits, the
    ''' column next to it, has no browser.
    ''' </summary>
    Public Property StandardDespatchUnits() As Prilelia.Excelerator.Types.Interfaces.IBrowse

    ''' <summary>
    ''' Builds the sheet layout on metaData in a fixed order: heading groups first, then field
    ''' definitions, then key columns. The fields name their group by string, and the key settings
    ''' at the end point at Warehouse and Product, the first two fields registered. Nothing is
    ''' returned; every result is stored on metaData.
    ''' </summary>
    Protected Overrides Sub DefineExcelMetadata(ByVal metaData As Prilelia.Excelerator.Types.MetaData.ExcelBasicMetaData)

        ' Heading groups are registered before any field that names one. The group argument passed
        ' to each Add below must equal one of these first strings.
        With metaData.GroupHeadingsList

            ' Empties the list before refilling it. Without this, running the method again on the
            ' same metadata object would append a second copy of all twelve groups.
            .Clear()


            ' Each ExcelDisplayGroup takes two strings, and for most groups they are identical.
            ' Fields choose their group by passing the first string to Add, for example "Unit
            ' Details" for UnitCode. Renaming a group's first string therefore means changing
            ' every Add that names it.
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Unit Details", "Unit Details"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Product Groups", "Product Groups"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Ledger Details", "Ledger Details"))
            ' EC Details gathers the fields that live on the nested StockEM object. The ordering
            ' of groups here does not have to match the order in which their fields are added
            ' below: ExpRevCode joins Project Accounting, the eleventh group, before any Unit
            ' Details field is added.
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("EC Details", "EC Details"))

            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Supersessions & Alternatives", "Supersessions & Alternatives"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Dimensions", "Dimensions"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Costing & Pricing", "Costing & Pricing"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Inventory Policy", "Inventory Policy"))
            ' Here the two strings differ. The first is "Stock Status (download)" and the second
            ' "Stock Status". The status and MTD/YTD fields pass the longer first string to Add,
            ' so it is the first string that ties fields to this group.
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Stock Status (download)", "Stock Status"))
            ' Works the same way as Stock Status: fields refer to "Period Usages (download)", the
            ' first string, not "Period Usages".
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Period Usages (download)", "Period Usages"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Project Accounting", "Project Accounting"))
            .Add(New Prilelia.Excelerator.Types.MetaData.ExcelDisplayGroup("Technical Description", "Technical Description"))

        End With


        ' Each field is registered with Add(Of StockDTO) and a selector lambda. The second
        ' argument is always left empty, the third is the group name and the fourth the caption.
        ' Add returns the field object, and chaining .BrowseObject onto it sets that field's
        ' browser in the same statement. A later Item call with the identical selector fetches the
        ' field again to set more properties, so each Item stays below its matching Add.
        With metaData.MetaDataFields
            ' Stock Record ID
            .Add(Of StockDTO)(Function(x) x.Warehouse) _
            .BrowseObject = StockCodes
            ' PreviousVersionRangeName strings are written out by hand, not taken from the
            ' property name. Renaming a StockDTO property leaves them as they are; for Warehouse
            ' the string simply happens to match.
            .Item(Of StockDTO)(Function(x) x.Warehouse).PreviousVersionRangeName = "Warehouse"
            ' AddMirrorDownload (the download-only mirror) is set to False explicitly on the two key columns only. Every other
            ' field keeps whatever default Add gives it.
            .Item(Of StockDTO)(Function(x) x.Warehouse).AddMirrorDownload = False

            ' Product is the second key column, added through ExtraKeyRanges at the end. Like
            ' Warehouse, it uses the StockCodes browser and has AddMirrorDownload set to False.
            .Add(Of StockDTO)(Function(x) x.Product) _
            .BrowseObject = StockCodes
            .Item(Of StockDTO)(Function(x) x.Product).PreviousVersionRangeName = "Product"
            .Item(Of StockDTO)(Function(x) x.Product).AddMirrorDownload = False

            ' Description and Alpha pass only the selector, with no group and no caption. They
            ' keep whatever group and caption Add supplies when those arguments are omitted.
            .Add(Of StockDTO)(Function(x) x.Description)
            .Item(Of StockDTO)(Function(x) x.Description).PreviousVersionRangeName = "Description"

            ' The two empty slots skip the second and third arguments. The third is the group, as
            ' the grouped fields below show, so this field gets the caption "Full Description" but
            ' no group.
            .Add(Of StockDTO)(Function(x) x.LongDescription, , , "Full Description")
            .Item(Of StockDTO)(Function(x) x.LongDescription).PreviousVersionRangeName = "LongDescription"

            .Add(Of StockDTO)(Function(x) x.Alpha)
            .Item(Of StockDTO)(Function(x) x.Alpha).PreviousVersionRangeName = "Alpha"

            ' BinNumber has the range name "bincode", in lower case and unlike the property. Keep
            ' every range name string exactly as spelled, since nothing in this method derives
            ' them.
            .Add(Of StockDTO)(Function(x) x.BinNumber, , , "Bin Number") _
            .BrowseObject = StockBin
            .Item(Of StockDTO)(Function(x) x.BinNumber).PreviousVersionRangeName = "bincode"

            ' Both the caption ("Number of db") and the range name ("QtyDecimalPlaces") differ
            ' from the property name. Searching the sheet for QuantityDecimalPlaces will find
            ' neither.
            .Add(Of StockDTO)(Function(x) x.QuantityDecimalPlaces, , , "Number of db")
            .Item(Of StockDTO)(Function(x) x.QuantityDecimalPlaces).PreviousVersionRangeName = "QtyDecimalPlaces"

            .Add(Of StockDTO)(Function(x) x.SerialNumbers, , , "Serial Numbers")
            .Item(Of StockDTO)(Function(x) x.SerialNumbers).PreviousVersionRangeName = "SerialNumbers"

            ' The range name is shortened to "ShelfLife", while the caption spells out "Standard
            ' Shelf Life".
            .Add(Of StockDTO)(Function(x) x.StandardShelfLife, , , "Standard Shelf Life")
            .Item(Of StockDTO)(Function(x) x.StandardShelfLife).PreviousVersionRangeName = "ShelfLife"

            .Add(Of StockDTO)(Function(x) x.BulkItem, , , "Bulk issue?")
            .Item(Of StockDTO)(Function(x) x.BulkItem).PreviousVersionRangeName = "BulkItem"

            ' BatchTraceability is captioned and range-named just "Traceability", so the word
            ' Batch appears in neither.
            .Add(Of StockDTO)(Function(x) x.BatchTraceability, , , "Traceability")
            .Item(Of StockDTO)(Function(x) x.BatchTraceability).PreviousVersionRangeName = "Traceability"

            .Add(Of StockDTO)(Function(x) x.StockType, , , "Stock Type")
            .Item(Of StockDTO)(Function(x) x.StockType).PreviousVersionRangeName = "StockType"

            ' StockTakeToleran is the DTO property's own spelling, and the selector only compiles
            ' if it matches that spelling exactly. The caption spells out "Tolerance", but the
            ' range name keeps the short form.
            .Add(Of StockDTO)(Function(x) x.StockTakeToleran, , , "Stock Take Tolerance")
            .Item(Of StockDTO)(Function(x) x.StockTakeToleran).PreviousVersionRangeName = "StockTakeToleran"

            ' This is the first field given a group. It has no Item call, so its
            ' PreviousVersionRangeName stays at whatever Add sets. It is the only field filed
            ' under Project Accounting.
            .Add(Of StockDTO)(Function(x) x.ExpRevCode, , "Project Accounting", "Expense Code") _
            .BrowseObject = ExpenseCodeBrowse

            ' The Unit Details fields start here: UnitCode with the StockUnits browser, followed
            ' by the two weight bounds.
            .Add(Of StockDTO)(Function(x) x.UnitCode, , "Unit Details", "Stock Unit") _
            .BrowseObject = StockUnits
            .Item(Of StockDTO)(Function(x) x.UnitCode).PreviousVersionRangeName = "UnitCode"

            ' WeightLow is captioned as the minimum weight per unit and Weight as the maximum. The
            ' property without a suffix is the upper bound.
            .Add(Of StockDTO)(Function(x) x.WeightLow, , "Unit Details", "Weight/Unit (Min)")
            .Item(Of StockDTO)(Function(x) x.WeightLow).PreviousVersionRangeName = "WeightLow"

            .Add(Of StockDTO)(Function(x) x.Weight, , "Unit Details", "Weight/Unit (Max)")
            .Item(Of StockDTO)(Function(x) x.Weight).PreviousVersionRangeName = "Weight"

            ' First of six product group columns, all of which share the ProductGroup browser. A,
            ' B and C use direct StockDTO properties with range names "AnalysisA" to "AnalysisC".
            .Add(Of StockDTO)(Function(x) x.AnalysisA, , "Product Groups", "Product Group A") _
            .BrowseObject = ProductGroup
            .Item(Of StockDTO)(Function(x) x.AnalysisA).PreviousVersionRangeName = "AnalysisA"

            .Add(Of StockDTO)(Function(x) x.AnalysisB, , "Product Groups", "Product Group B") _
            .BrowseObject = ProductGroup
            .Item(Of StockDTO)(Function(x) x.AnalysisB).PreviousVersionRangeName = "AnalysisB"

            .Add(Of StockDTO)(Function(x) x.AnalysisC, , "Product Groups", "Product Group C") _
            .BrowseObject = ProductGroup
            .Item(Of StockDTO)(Function(x) x.AnalysisC).PreviousVersionRangeName = "AnalysisC"

            ' D, E and F are reached through the nested Stockxpg object, both in Add and in the
            ' matching Item call. The parenthesised text at the end of the caption is shown as
            ' written.
            .Add(Of StockDTO)(Function(x) x.Stockxpg.AnalysisD, , "Product Groups", "Product Group D (DA0512)") _
            .BrowseObject = ProductGroup
            .Item(Of StockDTO)(Function(x) x.Stockxpg.AnalysisD).PreviousVersionRangeName = "AnalysisD"

            .Add(Of StockDTO)(Function(x) x.Stockxpg.AnalysisE, , "Product Groups", "Product Group E (DA0512)") _
            .BrowseObject = ProductGroup
            .Item(Of StockDTO)(Function(x) x.Stockxpg.AnalysisE).PreviousVersionRangeName = "AnalysisE"

            .Add(Of StockDTO)(Function(x) x.Stockxpg.AnalysisF, , "Product Groups", "Product Group F (DA0512)") _
            .BrowseObject = ProductGroup
            .Item(Of StockDTO)(Function(x) x.Stockxpg.AnalysisF).PreviousVersionRangeName = "AnalysisF"

            ' The two tolerance fields sit under Product Groups and have no browser. Their range
            ' names are in lower case with underscores ("delivery_qty_tol", "call_off_qty_tol"),
            ' unlike the surrounding fields.
            .Add(Of StockDTO)(Function(x) x.Stockxpg.DeliveryQtyTol, , "Product Groups", "Delivery Quantity Tolerance (DA0533)")
            .Item(Of StockDTO)(Function(x) x.Stockxpg.DeliveryQtyTol).PreviousVersionRangeName = "delivery_qty_tol"

            .Add(Of StockDTO)(Function(x) x.Stockxpg.CallOffQtyTol, , "Product Groups", "Call Off Quantity Tolerance (DA0534)")
            .Item(Of StockDTO)(Function(x) x.Stockxpg.CallOffQtyTol).PreviousVersionRangeName = "call_off_qty_tol"

            ' In Ledger Details, AnalysisXRef appears as Stock G/L Category with the
            ' StockGLCategories browser, and NominalKey as Sales G/L Category with
            ' SalesGLCategories. Only the captions tell the user which category each column holds.
            .Add(Of StockDTO)(Function(x) x.AnalysisXRef, , "Ledger Details", "Stock G/L Category") _
            .BrowseObject = StockGLCategories
            .Item(Of StockDTO)(Function(x) x.AnalysisXRef).PreviousVersionRangeName = "AnalysisXRef"

            .Add(Of StockDTO)(Function(x) x.NominalKey, , "Ledger Details", "Sales G/L Category") _
            .BrowseObject = SalesGLCategories
            .Item(Of StockDTO)(Function(x) x.NominalKey).PreviousVersionRangeName = "NominalKey"

            ' PurchaseKey is the only G/L category column in this group registered with no
            ' browser.
            .Add(Of StockDTO)(Function(x) x.PurchaseKey, , "Ledger Details", "Purchase G/L Category")
            .Item(Of StockDTO)(Function(x) x.PurchaseKey).PreviousVersionRangeName = "PurchaseKey"

            .Add(Of StockDTO)(Function(x) x.StockVatType, , "Ledger Details", "VAT Type") _
            .BrowseObject = VATTypes
            .Item(Of StockDTO)(Function(x) x.StockVatType).PreviousVersionRangeName = "StockVatType"

            ' Discount is captioned "SOP Discount Code" and PricingDiscount "POP Discount Code".
            ' Neither gets a browser, and each range name repeats its property name.
            .Add(Of StockDTO)(Function(x) x.Discount, , "Ledger Details", "SOP Discount Code")
            .Item(Of StockDTO)(Function(x) x.Discount).PreviousVersionRangeName = "Discount"

            .Add(Of StockDTO)(Function(x) x.PricingDiscount, , "Ledger Details", "POP Discount Code")
            .Item(Of StockDTO)(Function(x) x.PricingDiscount).PreviousVersionRangeName = "PricingDiscount"

            ' AbcCategory appears as "ABC Rating" but keeps the range name "AbcCategory".
            .Add(Of StockDTO)(Function(x) x.AbcCategory, , "Ledger Details", "ABC Rating")
            .Item(Of StockDTO)(Function(x) x.AbcCategory).PreviousVersionRangeName = "AbcCategory"

            ' Every EC Details selector goes through the nested StockEM object. Only the
            ' statistics indicator gets a browser; the blank line before its Item call is layout
            ' only.
            .Add(Of StockDTO)(Function(x) x.StockEM.StatisticsIndicator, , "EC Details", "Statistics Indicator") _
            .BrowseObject = StatisticsIndicatorBrowse

            .Item(Of StockDTO)(Function(x) x.StockEM.StatisticsIndicator).PreviousVersionRangeName = "StatisticsInd"

            ' The range names in this group are shortened forms such as "ProcessInd", "Commodity",
            ' "SuppUnitQty" and "CountryOrig", not the property names.
            .Add(Of StockDTO)(Function(x) x.StockEM.ProcessIndicator, , "EC Details", "Process Indicator")
            .Item(Of StockDTO)(Function(x) x.StockEM.ProcessIndicator).PreviousVersionRangeName = "ProcessInd"

            .Add(Of StockDTO)(Function(x) x.StockEM.CommodityCode, , "EC Details", "Commodity Code")
            .Item(Of StockDTO)(Function(x) x.StockEM.CommodityCode).PreviousVersionRangeName = "Commodity"

            .Add(Of StockDTO)(Function(x) x.StockEM.SizeSupplementaryUnts, , "EC Details", "Size in Supplementary Unts")
            .Item(Of StockDTO)(Function(x) x.StockEM.SizeSupplementaryUnts).PreviousVersionRangeName = "SuppUnitQty"

            .Add(Of StockDTO)(Function(x) x.StockEM.CountryOrigin, , "EC Details", "Country of Origin")
            .Item(Of StockDTO)(Function(x) x.StockEM.CountryOrigin).PreviousVersionRangeName = "CountryOrig"

            ' WeightKg has no Item call, so it keeps the default PreviousVersionRangeName from
            ' Add. In that it matches ExpRevCode and differs from the other EC fields.
            .Add(Of StockDTO)(Function(x) x.StockEM.WeightKg, , "EC Details", "Weight ")

            ' x.Supersession is the DTO value. The bare Supersession after BrowseObject is this
            ' class's IBrowse property. The range name is spelled "SuperSession", with a capital S
            ' in the middle.
            .Add(Of StockDTO)(Function(x) x.Supersession, , "Supersessions & Alternatives", "Supersession") _
            .BrowseObject = Supersession
            .Item(Of StockDTO)(Function(x) x.Supersession).PreviousVersionRangeName = "SuperSession"


            ' SupersessionDate takes DateBrowse, the same browser given later to LastRevalue.
            .Add(Of StockDTO)(Function(x) x.SupersessionDate, , "Supersessions & Alternatives", "Supersession Date") _
            .BrowseObject = DateBrowse

            .Item(Of StockDTO)(Function(x) x.SupersessionDate).PreviousVersionRangeName = "SupersessionDate"

            ' All ten alternatives share the Alternative browser. Captions number them 1 to 10,
            ' while properties and range names use two digits, 01 to 10.
            .Add(Of StockDTO)(Function(x) x.Alternatives01, , "Supersessions & Alternatives", "Alternatives 1") _
            .BrowseObject = Alternative
            .Item(Of StockDTO)(Function(x) x.Alternatives01).PreviousVersionRangeName = "Alternatives01"

            .Add(Of StockDTO)(Function(x) x.Alternatives02, , "Supersessions & Alternatives", "Alternatives 2") _
            .BrowseObject = Alternative
            .Item(Of StockDTO)(Function(x) x.Alternatives02).PreviousVersionRangeName = "Alternatives02"

            .Add(Of StockDTO)(Function(x) x.Alternatives03, , "Supersessions & Alternatives", "Alternatives 3") _
            .BrowseObject = Alternative
            .Item(Of StockDTO)(Function(x) x.Alternatives03).PreviousVersionRangeName = "Alternatives03"

            .Add(Of StockDTO)(Function(x) x.Alternatives04, , "Supersessions & Alternatives", "Alternatives 4") _
            .BrowseObject = Alternative
            .Item(Of StockDTO)(Function(x) x.Alternatives04).PreviousVersionRangeName = "Alternatives04"

            .Add(Of StockDTO)(Function(x) x.Alternatives05, , "Supersessions & Alternatives", "Alternatives 5") _
            .BrowseObject = Alternative
            .Item(Of StockDTO)(Function(x) x.Alternatives05).PreviousVersionRangeName = "Alternatives05"

            .Add(Of StockDTO)(Function(x) x.Alternatives06, , "Supersessions & Alternatives", "Alternatives 6") _
              .BrowseObject = Alternative
            .Item(Of StockDTO)(Function(x) x.Alternatives06).PreviousVersionRangeName = "Alternatives06"

            .Add(Of StockDTO)(Function(x) x.Alternatives07, , "Supersessions & Alternatives", "Alternatives 7") _
            .BrowseObject = Alternative
            .Item(Of StockDTO)(Function(x) x.Alternatives07).PreviousVersionRangeName = "Alternatives07"

            .Add(Of StockDTO)(Function(x) x.Alternatives08, , "Supersessions & Alternatives", "Alternatives 8") _
            .BrowseObject = Alternative
            .Item(Of StockDTO)(Function(x) x.Alternatives08).PreviousVersionRangeName = "Alternatives08"

            .Add(Of StockDTO)(Function(x) x.Alternatives09, , "Supersessions & Alternatives", "Alternatives 9") _
           .BrowseObject = Alternative
            .Item(Of StockDTO)(Function(x) x.Alternatives09).PreviousVersionRangeName = "Alternatives09"

            .Add(Of StockDTO)(Function(x) x.Alternatives10, , "Supersessions & Alternatives", "Alternatives 10") _
           .BrowseObject = Alternative
            .Item(Of StockDTO)(Function(x) x.Alternatives10).PreviousVersionRangeName = "Alternatives10"

            ' The Dimensions fields come in pairs: a measure (StockWidth, StockLength,
            ' StockHeight) is followed by its unit (UnitWidth, UnitLength, UnitHeight). None of
            ' them has a browser.
            .Add(Of StockDTO)(Function(x) x.StockWidth, , "Dimensions", "Stock Width")
            .Item(Of StockDTO)(Function(x) x.StockWidth).PreviousVersionRangeName = "StockWidth"

            .Add(Of StockDTO)(Function(x) x.UnitWidth, , "Dimensions", "Width Unit")
            .Item(Of StockDTO)(Function(x) x.UnitWidth).PreviousVersionRangeName = "UnitWidth"

            .Add(Of StockDTO)(Function(x) x.StockLength, , "Dimensions", "Stock Length")
            .Item(Of StockDTO)(Function(x) x.StockLength).PreviousVersionRangeName = "StockLength"

            .Add(Of StockDTO)(Function(x) x.UnitLength, , "Dimensions", "Length Unit")
            .Item(Of StockDTO)(Function(x) x.UnitLength).PreviousVersionRangeName = "UnitLength"

            .Add(Of StockDTO)(Function(x) x.StockHeight, , "Dimensions", "Stock Height")
            .Item(Of StockDTO)(Function(x) x.StockHeight).PreviousVersionRangeName = "StockHeight"

            .Add(Of StockDTO)(Function(x) x.UnitHeight, , "Dimensions", "Height Unit")
            .Item(Of StockDTO)(Function(x) x.UnitHeight).PreviousVersionRangeName = "UnitHeight"

            ' Drawing and catalogue numbers are filed under the Dimensions heading along with the
            ' measures.
            .Add(Of StockDTO)(Function(x) x.DrawingNumber, , "Dimensions", "Drawing Number")
            .Item(Of StockDTO)(Function(x) x.DrawingNumber).PreviousVersionRangeName = "DrawingNumber"

            .Add(Of StockDTO)(Function(x) x.CatalogueNumber, , "Dimensions", "Catalogue Number")
            .Item(Of StockDTO)(Function(x) x.CatalogueNumber).PreviousVersionRangeName = "CatalogueNumber"

            ' Packaging is the only Dimensions column with a browser, taken from the Packages
            ' property.
            .Add(Of StockDTO)(Function(x) x.Packaging, , "Dimensions", "Packaging") _
           .BrowseObject = Packages
            .Item(Of StockDTO)(Function(x) x.Packaging).PreviousVersionRangeName = "Packaging"

            .Add(Of StockDTO)(Function(x) x.ShippingCategory, , "Dimensions", "Shipping Category")
            .Item(Of StockDTO)(Function(x) x.ShippingCategory).PreviousVersionRangeName = "ShippingCategory"

            ' In Costing & Pricing, the four Standard components (Material, Overhead, Labour,
            ' Subcontra) are followed by four Current components in the same order.
            .Add(Of StockDTO)(Function(x) x.StandardMaterial, , "Costing & Pricing", "Standard Material")
            .Item(Of StockDTO)(Function(x) x.StandardMaterial).PreviousVersionRangeName = "StandardMaterial"

            .Add(Of StockDTO)(Function(x) x.StandardOverhead, , "Costing & Pricing", "Standard Overhead")
            .Item(Of StockDTO)(Function(x) x.StandardOverhead).PreviousVersionRangeName = "StandardOverhead"

            .Add(Of StockDTO)(Function(x) x.StandardLabour, , "Costing & Pricing", "Standard Labour")
            .Item(Of StockDTO)(Function(x) x.StandardLabour).PreviousVersionRangeName = "StandardLabour"

            ' StandardSubcontra is shown as "Standard Outwork". CurrentSubContract below is shown
            ' as "Current Outwork", so the word in the caption differs from the property.
            .Add(Of StockDTO)(Function(x) x.StandardSubcontra, , "Costing & Pricing", "Standard Outwork")
            .Item(Of StockDTO)(Function(x) x.StandardSubcontra).PreviousVersionRangeName = "StandardSubcontra"

            .Add(Of StockDTO)(Function(x) x.CurrentMaterial, , "Costing & Pricing", "Current Material")
            .Item(Of StockDTO)(Function(x) x.CurrentMaterial).PreviousVersionRangeName = "CurrentMaterial"

            .Add(Of StockDTO)(Function(x) x.CurrentOverhead, , "Costing & Pricing", "Current Overhead")
            .Item(Of StockDTO)(Function(x) x.CurrentOverhead).PreviousVersionRangeName = "CurrentOverhead"

            .Add(Of StockDTO)(Function(x) x.CurrentLabour, , "Costing & Pricing", "Current Labour")
            .Item(Of StockDTO)(Function(x) x.CurrentLabour).PreviousVersionRangeName = "CurrentLabour"

            .Add(Of StockDTO)(Function(x) x.CurrentSubContract, , "Costing & Pricing", "Current Outwork")
            .Item(Of StockDTO)(Function(x) x.CurrentSubContract).PreviousVersionRangeName = "CurrentSubContract"

            ' Material and overhead on-cost carry a "%" in their captions, while SubOncost is
            ' captioned "Sub On cost" without one.
            .Add(Of StockDTO)(Function(x) x.MaterialOnCost, , "Costing & Pricing", "Material On Cost %")
            .Item(Of StockDTO)(Function(x) x.MaterialOnCost).PreviousVersionRangeName = "MaterialOnCost"

            .Add(Of StockDTO)(Function(x) x.OverheadOnCost, , "Costing & Pricing", "Overhead On Cost %")
            .Item(Of StockDTO)(Function(x) x.OverheadOnCost).PreviousVersionRangeName = "OverheadOnCost"

            .Add(Of StockDTO)(Function(x) x.SubOncost, , "Costing & Pricing", "Sub On cost")
            .Item(Of StockDTO)(Function(x) x.SubOncost).PreviousVersionRangeName = "SubOncost"


            ' LastRevalue is the second column using DateBrowse.
            .Add(Of StockDTO)(Function(x) x.LastRevalue, , "Costing & Pricing", "Last Revalue") _
            .BrowseObject = DateBrowse
            .Item(Of StockDTO)(Function(x) x.LastRevalue).PreviousVersionRangeName = "LastRevalue"

            ' VatInclusive appears to the user as "VAT on price", while its range name stays
            ' "VatInclusive".
            .Add(Of StockDTO)(Function(x) x.VatInclusive, , "Costing & Pricing", "VAT on price")
            .Item(Of StockDTO)(Function(x) x.VatInclusive).PreviousVersionRangeName = "VatInclusive"

            ' StandardCost is captioned "Total Standard Cost" but is mapped like any other column.
            ' This metadata does not compute it from the four Standard components above.
            .Add(Of StockDTO)(Function(x) x.StandardCost, , "Costing & Pricing", "Total Standard Cost")
            .Item(Of StockDTO)(Function(x) x.StandardCost).PreviousVersionRangeName = "StandardCost"

            ' Price is captioned "Standard Price" and CurrentCost below "Current Price". The range
            ' name here is lower-case "price".
            .Add(Of StockDTO)(Function(x) x.Price, , "Costing & Pricing", "Standard Price")
            .Item(Of StockDTO)(Function(x) x.Price).PreviousVersionRangeName = "price"

            .Add(Of StockDTO)(Function(x) x.CurrentCost, , "Costing & Pricing", "Current Price")
            .Item(Of StockDTO)(Function(x) x.CurrentCost).PreviousVersionRangeName = "CurrentCost"

            ' StandardSellingUnits and StandardSellingFactor are registered without a browser,
            ' while the despatch and buying unit columns nearby have one.
            .Add(Of StockDTO)(Function(x) x.StandardSellingUnits, , "Costing & Pricing", "Standard Selling Units")
            .Item(Of StockDTO)(Function(x) x.StandardSellingUnits).PreviousVersionRangeName = "StandardSellingUnits"


            .Add(Of StockDTO)(Function(x) x.StandardSellingFactor, , "Costing & Pricing", "Standard Selling Factor")
            .Item(Of StockDTO)(Function(x) x.StandardSellingFactor).PreviousVersionRangeName = "StandardSellingFactor"

            ' DespatchUnits gets the StandardDespatchUnits browser, despite the difference in
            ' names.
            .Add(Of StockDTO)(Function(x) x.DespatchUnits, , "Costing & Pricing", "Despatch Units") _
              .BrowseObject = StandardDespatchUnits
            .Item(Of StockDTO)(Function(x) x.DespatchUnits).PreviousVersionRangeName = "DespatchUnits"

            .Add(Of StockDTO)(Function(x) x.StandardCostFreeze, , "Costing & Pricing", "Standard Cost Freeze")
            .Item(Of StockDTO)(Function(x) x.StandardCostFreeze).PreviousVersionRangeName = "StandardCostFreeze"

            .Add(Of StockDTO)(Function(x) x.ExpectedCost, , "Costing & Pricing", "Expected Cost")
            .Item(Of StockDTO)(Function(x) x.ExpectedCost).PreviousVersionRangeName = "ExpectedCost"

            ' StandardBuyingUnit uses the StandardBuyingUnits browser, and its range name is
            ' shortened to "BuyingUnit".
            .Add(Of StockDTO)(Function(x) x.StandardBuyingUnit, , "Costing & Pricing", "Standard Buying Units") _
             .BrowseObject = StandardBuyingUnits
            .Item(Of StockDTO)(Function(x) x.StandardBuyingUnit).PreviousVersionRangeName = "BuyingUnit"

            ' The browser is set to Nothing explicitly, so this factor column has no lookup, the
            ' same as StandardSellingFactor, which leaves BrowseObject unset.
            .Add(Of StockDTO)(Function(x) x.StandardBuyingFactor, , "Costing & Pricing", "Standard Buying Factor") _
             .BrowseObject = Nothing
            .Item(Of StockDTO)(Function(x) x.StandardBuyingFactor).PreviousVersionRangeName = "BuyingFactor"

            .Add(Of StockDTO)(Function(x) x.DespatchUnitUse, , "Costing & Pricing", "Despatch Unit Use")
            .Item(Of StockDTO)(Function(x) x.DespatchUnitUse).PreviousVersionRangeName = "DespatchUnitUse"

            ' In Inventory Policy, MinimumStockLevel is captioned "Reorder Level" and range-named
            ' "MinStockLevel". Property, caption and range name are three different words.
            .Add(Of StockDTO)(Function(x) x.MinimumStockLevel, , "Inventory Policy", "Reorder Level")
            .Item(Of StockDTO)(Function(x) x.MinimumStockLevel).PreviousVersionRangeName = "MinStockLevel"

            .Add(Of StockDTO)(Function(x) x.SafetyStockLevel, , "Inventory Policy", "Safety Level")
            .Item(Of StockDTO)(Function(x) x.SafetyStockLevel).PreviousVersionRangeName = "SafetyStockLevel"

            .Add(Of StockDTO)(Function(x) x.MaximumStockLevel, , "Inventory Policy", "Maximum Level")
            ' The range name is exactly "MaxStockLeve", with no final l. Match that string as
            ' written when looking up this range.
            .Item(Of StockDTO)(Function(x) x.MaximumStockLevel).PreviousVersionRangeName = "MaxStockLeve"

            .Add(Of StockDTO)(Function(x) x.LeadTime, , "Inventory Policy", "Lead Time")
            .Item(Of StockDTO)(Function(x) x.LeadTime).PreviousVersionRangeName = "LeadTime"

            ' ReviewDays, ReorderDays and SafetyDays all keep their property names as range names.
            .Add(Of StockDTO)(Function(x) x.ReviewDays, , "Inventory Policy", "Review Days")
            .Item(Of StockDTO)(Function(x) x.ReviewDays).PreviousVersionRangeName = "ReviewDays"

            .Add(Of StockDTO)(Function(x) x.ReorderDays, , "Inventory Policy", "Reorder Days")
            .Item(Of StockDTO)(Function(x) x.ReorderDays).PreviousVersionRangeName = "ReorderDays"

            .Add(Of StockDTO)(Function(x) x.SafetyDays, , "Inventory Policy", "Safety Days")
            .Item(Of StockDTO)(Function(x) x.SafetyDays).PreviousVersionRangeName = "SafetyDays"

            ' AdminCost is captioned "Admin Cost", but its range name is "SetupCost".
            .Add(Of StockDTO)(Function(x) x.AdminCost, , "Inventory Policy", "Admin Cost")
            .Item(Of StockDTO)(Function(x) x.AdminCost).PreviousVersionRangeName = "SetupCost"

            .Add(Of StockDTO)(Function(x) x.InspectCycle, , "Inventory Policy", "Inspect Cycle")
            .Item(Of StockDTO)(Function(x) x.InspectCycle).PreviousVersionRangeName = "InspectCycle"

            .Add(Of StockDTO)(Function(x) x.InspectionYield, , "Inventory Policy", "Inspection Yield")
            .Item(Of StockDTO)(Function(x) x.InspectionYield).PreviousVersionRangeName = "InspectionYield"

            ' InventoryType carries the range name "MpsType".
            .Add(Of StockDTO)(Function(x) x.InventoryType, , "Inventory Policy", "Inventory Type")
            .Item(Of StockDTO)(Function(x) x.InventoryType).PreviousVersionRangeName = "MpsType"

            .Add(Of StockDTO)(Function(x) x.EconomicReorderQ, , "Inventory Policy", "Economic Reorder Quantity")
            .Item(Of StockDTO)(Function(x) x.EconomicReorderQ).PreviousVersionRangeName = "EconomicReorderQ"

            .Add(Of StockDTO)(Function(x) x.ReorderIncrementQuantity, , "Inventory Policy", "Reorder increment quantity")
            ' ReorderIncrementQuantity uses the range name "MrpReorderRoundi", which shares no
            ' words with the property name.
            .Item(Of StockDTO)(Function(x) x.ReorderIncrementQuantity).PreviousVersionRangeName = "MrpReorderRoundi"

            .Add(Of StockDTO)(Function(x) x.ReorderFreeze, , "Inventory Policy", "Reorder level freeze")
            .Item(Of StockDTO)(Function(x) x.ReorderFreeze).PreviousVersionRangeName = "ReorderFreeze"

            .Add(Of StockDTO)(Function(x) x.ReorderBatchingMode, , "Inventory Policy", "Reorder batching mode")
            ' ReorderBatchingMode uses range name "MrpBatching".
            .Item(Of StockDTO)(Function(x) x.ReorderBatchingMode).PreviousVersionRangeName = "MrpBatching"

            .Add(Of StockDTO)(Function(x) x.MRPSafetyLevel, , "Inventory Policy", "MRP safety level")
            ' MRPSafetyLevel uses range name "WorkingLevel".
            .Item(Of StockDTO)(Function(x) x.MRPSafetyLevel).PreviousVersionRangeName = "WorkingLevel"

            .Add(Of StockDTO)(Function(x) x.MakeOrBuy, , "Inventory Policy", "Make Or Buy")
            .Item(Of StockDTO)(Function(x) x.MakeOrBuy).PreviousVersionRangeName = "MakeOrBuy"

            ' Spare01 is shown to the user as "Fixed Period Days" and keeps "Spare01" as its range
            ' name. Only the caption tells what the column holds.
            .Add(Of StockDTO)(Function(x) x.Spare01, , "Inventory Policy", "Fixed Period Days")
            .Item(Of StockDTO)(Function(x) x.Spare01).PreviousVersionRangeName = "Spare01"

            ' ExpectedPRYield uses range name "PrYield".
            .Add(Of StockDTO)(Function(x) x.ExpectedPRYield, , "Inventory Policy", "Expected P&R Yield")
            .Item(Of StockDTO)(Function(x) x.ExpectedPRYield).PreviousVersionRangeName = "PrYield"


            ' Supplier and LastSupplier share the Suppliers browser. They differ only in caption
            ' ("Preferred Supplier" vs "Last Supplier") and range name.
            .Add(Of StockDTO)(Function(x) x.Supplier, , "Inventory Policy", "Preferred Supplier") _
              .BrowseObject = Suppliers
            .Item(Of StockDTO)(Function(x) x.Supplier).PreviousVersionRangeName = "Supplier"

            .Add(Of StockDTO)(Function(x) x.LastSupplier, , "Inventory Policy", "Last Supplier") _
              .BrowseObject = Suppliers
            .Item(Of StockDTO)(Function(x) x.LastSupplier).PreviousVersionRangeName = "LastSupplier"

            ' BuyerId has no browser. Its range name is the property name.
            .Add(Of StockDTO)(Function(x) x.BuyerId, , "Inventory Policy", "Buyer ID")
            .Item(Of StockDTO)(Function(x) x.BuyerId).PreviousVersionRangeName = "BuyerId"

            .Add(Of StockDTO)(Function(x) x.LevelOfDetail, , "Inventory Policy", "Level Of Detail")
            ' The range name for LevelOfDetail uses a lower-case "of": "LevelofDetail".
            .Item(Of StockDTO)(Function(x) x.LevelOfDetail).PreviousVersionRangeName = "LevelofDetail"

            ' ReplenishCategory takes the ReplenishCategories browser, and its range name is the
            ' property name.
            .Add(Of StockDTO)(Function(x) x.ReplenishCategory, , "Inventory Policy", "Replenishment Category") _
              .BrowseObject = ReplenishCategories
            .Item(Of StockDTO)(Function(x) x.ReplenishCategory).PreviousVersionRangeName = "ReplenishCategory"

            ' Held and Obsolete pass a group but no caption. They keep the default caption from
            ' Add.
            .Add(Of StockDTO)(Function(x) x.Held, , "Inventory Policy")
            .Item(Of StockDTO)(Function(x) x.Held).PreviousVersionRangeName = "Held"

            .Add(Of StockDTO)(Function(x) x.Obsolete, , "Inventory Policy")
            .Item(Of StockDTO)(Function(x) x.Obsolete).PreviousVersionRangeName = "Obsolete"

            ' The status fields are all filed under "Stock Status (download)", the first string of
            ' that heading group.
            .Add(Of StockDTO)(Function(x) x.PhysicalQuantity, , "Stock Status (download)", "Physical Quantity")
            .Item(Of StockDTO)(Function(x) x.PhysicalQuantity).PreviousVersionRangeName = "PhysicalQty"

            .Add(Of StockDTO)(Function(x) x.AllocatedQuantity, , "Stock Status (download)", "Allocated Quantity")
            .Item(Of StockDTO)(Function(x) x.AllocatedQuantity).PreviousVersionRangeName = "AllocatedQty"

            .Add(Of StockDTO)(Function(x) x.ForwardOrderQuantity, , "Stock Status (download)", "Forward Order Quantity")
            .Item(Of StockDTO)(Function(x) x.ForwardOrderQuantity).PreviousVersionRangeName = "ForwardOrderQty"

            .Add(Of StockDTO)(Function(x) x.BackOrderQuantity, , "Stock Status (download)", "Back Order Quantity")
            .Item(Of StockDTO)(Function(x) x.BackOrderQuantity).PreviousVersionRangeName = "BackOrderQty"

            .Add(Of StockDTO)(Function(x) x.OnOrderQuantity, , "Stock Status (download)", "On Order Quantity")
            .Item(Of StockDTO)(Function(x) x.OnOrderQuantity).PreviousVersionRangeName = "OnOrderQty"

            .Add(Of StockDTO)(Function(x) x.UninspectedQuantity, , "Stock Status (download)", "Uninspected Quantity")
            .Item(Of StockDTO)(Function(x) x.UninspectedQuantity).PreviousVersionRangeName = "UninspectedQty"

            ' StockDate has no browser, unlike the two date columns that use DateBrowse.
            .Add(Of StockDTO)(Function(x) x.StockDate, , "Stock Status (download)", "Stock Date")
            .Item(Of StockDTO)(Function(x) x.StockDate).PreviousVersionRangeName = "StockDate"

            ' MonthToDate01 to 10 map in order to Sales, Issues, Goods In, Adjustments, Transfers,
            ' Scrapped, Receipts, Returns, Dekits and Reworks. Only the caption carries that
            ' meaning; the property and range name are just numbered.
            .Add(Of StockDTO)(Function(x) x.MonthToDate01, , "Stock Status (download)", "MTD Sales")
            .Item(Of StockDTO)(Function(x) x.MonthToDate01).PreviousVersionRangeName = "MonthToDate01"

            .Add(Of StockDTO)(Function(x) x.MonthToDate02, , "Stock Status (download)", "MTD Issues")
            .Item(Of StockDTO)(Function(x) x.MonthToDate02).PreviousVersionRangeName = "MonthToDate02"

            .Add(Of StockDTO)(Function(x) x.MonthToDate03, , "Stock Status (download)", "MTD Goods In")
            .Item(Of StockDTO)(Function(x) x.MonthToDate03).PreviousVersionRangeName = "MonthToDate03"

            .Add(Of StockDTO)(Function(x) x.MonthToDate04, , "Stock Status (download)", "MTD Adjustments")
            .Item(Of StockDTO)(Function(x) x.MonthToDate04).PreviousVersionRangeName = "MonthToDate04"

            .Add(Of StockDTO)(Function(x) x.MonthToDate05, , "Stock Status (download)", "MTD Transfers")
            .Item(Of StockDTO)(Function(x) x.MonthToDate05).PreviousVersionRangeName = "MonthToDate05"

            .Add(Of StockDTO)(Function(x) x.MonthToDate06, , "Stock Status (download)", "MTD Scrapped")
            .Item(Of StockDTO)(Function(x) x.MonthToDate06).PreviousVersionRangeName = "MonthToDate06"

            .Add(Of StockDTO)(Function(x) x.MonthToDate07, , "Stock Status (download)", "MTD Receipts")
            .Item(Of StockDTO)(Function(x) x.MonthToDate07).PreviousVersionRangeName = "MonthToDate07"

            .Add(Of StockDTO)(Function(x) x.MonthToDate08, , "Stock Status (download)", "MTD Returns")
            .Item(Of StockDTO)(Function(x) x.MonthToDate08).PreviousVersionRangeName = "MonthToDate08"

            .Add(Of StockDTO)(Function(x) x.MonthToDate09, , "Stock Status (download)", "MTD Dekits")
            .Item(Of StockDTO)(Function(x) x.MonthToDate09).PreviousVersionRangeName = "MonthToDate09"

            .Add(Of StockDTO)(Function(x) x.MonthToDate10, , "Stock Status (download)", "MTD Reworks")
            .Item(Of StockDTO)(Function(x) x.MonthToDate10).PreviousVersionRangeName = "MonthToDate10"

            ' YearToDate01 to 10 follow the same order as the MTD columns. For example,
            ' YearToDate06 and MonthToDate06 are both Scrapped.
            .Add(Of StockDTO)(Function(x) x.YearToDate01, , "Stock Status (download)", "YTD Sales")
            .Item(Of StockDTO)(Function(x) x.YearToDate01).PreviousVersionRangeName = "YearToDate01"

            .Add(Of StockDTO)(Function(x) x.YearToDate02, , "Stock Status (download)", "YTD Issues")
            .Item(Of StockDTO)(Function(x) x.YearToDate02).PreviousVersionRangeName = "YearToDate02"

            .Add(Of StockDTO)(Function(x) x.YearToDate03, , "Stock Status (download)", "YTD Goods In")
            .Item(Of StockDTO)(Function(x) x.YearToDate03).PreviousVersionRangeName = "YearToDate03"

            .Add(Of StockDTO)(Function(x) x.YearToDate04, , "Stock Status (download)", "YTD Adjustments")
            .Item(Of StockDTO)(Function(x) x.YearToDate04).PreviousVersionRangeName = "YearToDate04"

            .Add(Of StockDTO)(Function(x) x.YearToDate05, , "Stock Status (download)", "YTD Transfers")
            .Item(Of StockDTO)(Function(x) x.YearToDate05).PreviousVersionRangeName = "YearToDate05"

            .Add(Of StockDTO)(Function(x) x.YearToDate06, , "Stock Status (download)", "YTD Scrapped")
            .Item(Of StockDTO)(Function(x) x.YearToDate06).PreviousVersionRangeName = "YearToDate06"

            .Add(Of StockDTO)(Function(x) x.YearToDate07, , "Stock Status (download)", "YTD Receipts")
            .Item(Of StockDTO)(Function(x) x.YearToDate07).PreviousVersionRangeName = "YearToDate07"

            .Add(Of StockDTO)(Function(x) x.YearToDate08, , "Stock Status (download)", "YTD Returns")
            .Item(Of StockDTO)(Function(x) x.YearToDate08).PreviousVersionRangeName = "YearToDate08"

            .Add(Of StockDTO)(Function(x) x.YearToDate09, , "Stock Status (download)", "YTD Dekits")
            .Item(Of StockDTO)(Function(x) x.YearToDate09).PreviousVersionRangeName = "YearToDate09"

            .Add(Of StockDTO)(Function(x) x.YearToDate10, , "Stock Status (download)", "YTD Reworks")
            .Item(Of StockDTO)(Function(x) x.YearToDate10).PreviousVersionRangeName = "YearToDate10"

            ' The three previous sale values are captioned "Last 3 months sales (1)" to "(3)".
            ' Their range names shorten Value to "Val".
            .Add(Of StockDTO)(Function(x) x.PreviousSaleValue1, , "Stock Status (download)", "Last 3 months sales (1)")
            .Item(Of StockDTO)(Function(x) x.PreviousSaleValue1).PreviousVersionRangeName = "PreviousSaleVal1"

            .Add(Of StockDTO)(Function(x) x.PreviousSaleValue2, , "Stock Status (download)", "Last 3 months sales (2)")
            .Item(Of StockDTO)(Function(x) x.PreviousSaleValue2).PreviousVersionRangeName = "PreviousSaleVal2"

            .Add(Of StockDTO)(Function(x) x.PreviousSaleValue3, , "Stock Status (download)", "Last 3 months sales (3)")
            .Item(Of StockDTO)(Function(x) x.PreviousSaleValue3).PreviousVersionRangeName = "PreviousSaleVal3"

            ' Period Usages registers three runs of thirteen columns each: demand, issue quantity
            ' and issue value, numbered 01 to 13.
            .Add(Of StockDTO)(Function(x) x.PeriodDemand01, , "Period Usages (download)", "Period Demand 01")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand01).PreviousVersionRangeName = "PeriodDemand01"

            .Add(Of StockDTO)(Function(x) x.PeriodDemand02, , "Period Usages (download)", "Period Demand 02")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand02).PreviousVersionRangeName = "PeriodDemand02"

            .Add(Of StockDTO)(Function(x) x.PeriodDemand03, , "Period Usages (download)", "Period Demand 03")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand03).PreviousVersionRangeName = "PeriodDemand03"

            .Add(Of StockDTO)(Function(x) x.PeriodDemand04, , "Period Usages (download)", "Period Demand 04")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand04).PreviousVersionRangeName = "PeriodDemand04"

            .Add(Of StockDTO)(Function(x) x.PeriodDemand05, , "Period Usages (download)", "Period Demand 05")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand05).PreviousVersionRangeName = "PeriodDemand05"

            .Add(Of StockDTO)(Function(x) x.PeriodDemand06, , "Period Usages (download)", "Period Demand 06")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand06).PreviousVersionRangeName = "PeriodDemand06"

            .Add(Of StockDTO)(Function(x) x.PeriodDemand07, , "Period Usages (download)", "Period Demand 07")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand07).PreviousVersionRangeName = "PeriodDemand07"

            .Add(Of StockDTO)(Function(x) x.PeriodDemand08, , "Period Usages (download)", "Perod Demand 08")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand08).PreviousVersionRangeName = "PeriodDemand08"

            .Add(Of StockDTO)(Function(x) x.PeriodDemand09, , "Period Usages (download)", "Period Demand 09")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand09).PreviousVersionRangeName = "PeriodDemand09"

            .Add(Of StockDTO)(Function(x) x.PeriodDemand10, , "Period Usages (download)", "Period Demand 10")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand10).PreviousVersionRangeName = "PeriodDemand10"

            .Add(Of StockDTO)(Function(x) x.PeriodDemand11, , "Period Usages (download)", "Period Demand 11")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand11).PreviousVersionRangeName = "PeriodDemand11"

            .Add(Of StockDTO)(Function(x) x.PeriodDemand12, , "Period Usages (download)", "Period Demand 12")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand12).PreviousVersionRangeName = "PeriodDemand12"

            .Add(Of StockDTO)(Function(x) x.PeriodDemand13, , "Period Usages (download)", "Period Demand 13")
            .Item(Of StockDTO)(Function(x) x.PeriodDemand13).PreviousVersionRangeName = "PeriodDemand13"

            ' Issue quantity range names shorten Quantity to "Qty", as in "PeriodIssueQty01".
            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity01, , "Period Usages (download)", "Period Issue Quantity 01")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity01).PreviousVersionRangeName = "PeriodIssueQty01"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity02, , "Period Usages (download)", "Period Issue Quantity 02")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity02).PreviousVersionRangeName = "PeriodIssueQty02"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity03, , "Period Usages (download)", "Period Issue Quantity 03")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity03).PreviousVersionRangeName = "PeriodIssueQty03"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity04, , "Period Usages (download)", "Period Issue Quantity 04")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity04).PreviousVersionRangeName = "PeriodIssueQty04"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity05, , "Period Usages (download)", "Period Issue Quantity 05")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity05).PreviousVersionRangeName = "PeriodIssueQty05"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity06, , "Period Usages (download)", "Period Issue Quantity 06")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity06).PreviousVersionRangeName = "PeriodIssueQty06"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity07, , "Period Usages (download)", "Period Issue Quantity 07")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity07).PreviousVersionRangeName = "PeriodIssueQty07"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity08, , "Period Usages (download)", "Period Issue Quantity 08")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity08).PreviousVersionRangeName = "PeriodIssueQty08"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity09, , "Period Usages (download)", "Period Issue Quantity 09")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity09).PreviousVersionRangeName = "PeriodIssueQty09"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity10, , "Period Usages (download)", "Period Issue Quantity 10")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity10).PreviousVersionRangeName = "PeriodIssueQty10"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity11, , "Period Usages (download)", "Period Issue Quantity 11")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity11).PreviousVersionRangeName = "PeriodIssueQty11"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity12, , "Period Usages (download)", "Period Issue Quantity 12")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity12).PreviousVersionRangeName = "PeriodIssueQty12"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueQuantity13, , "Period Usages (download)", "Period Issue Quantity 13")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueQuantity13).PreviousVersionRangeName = "PeriodIssueQty13"

            ' Issue value range names shorten Value to "Val", as in "PeriodIssueVal01".
            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue01, , "Period Usages (download)", "Period Issue Value 01")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue01).PreviousVersionRangeName = "PeriodIssueVal01"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue02, , "Period Usages (download)", "Period Issue Value 02")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue02).PreviousVersionRangeName = "PeriodIssueVal02"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue03, , "Period Usages (download)", "Period Issue Value 03")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue03).PreviousVersionRangeName = "PeriodIssueVal03"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue04, , "Period Usages (download)", "Period Issue Value 04")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue04).PreviousVersionRangeName = "PeriodIssueVal04"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue05, , "Period Usages (download)", "Period Issue Value 05")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue05).PreviousVersionRangeName = "PeriodIssueVal05"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue06, , "Period Usages (download)", "Period Issue Value 06")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue06).PreviousVersionRangeName = "PeriodIssueVal06"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue07, , "Period Usages (download)", "Period Issue Value 07")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue07).PreviousVersionRangeName = "PeriodIssueVal07"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue08, , "Period Usages (download)", "Period Issue Value 08")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue08).PreviousVersionRangeName = "PeriodIssueVal08"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue09, , "Period Usages (download)", "Period Issue Value 09")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue09).PreviousVersionRangeName = "PeriodIssueVal09"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue10, , "Period Usages (download)", "Period Issue Value 10")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue10).PreviousVersionRangeName = "PeriodIssueVal10"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue11, , "Period Usages (download)", "Period Issue Value 11")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue11).PreviousVersionRangeName = "PeriodIssueVal11"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue12, , "Period Usages (download)", "Period Issue Value 12")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue12).PreviousVersionRangeName = "PeriodIssueVal12"

            .Add(Of StockDTO)(Function(x) x.PeriodIssueValue13, , "Period Usages (download)", "Period Issue Value 13")
            .Item(Of StockDTO)(Function(x) x.PeriodIssueValue13).PreviousVersionRangeName = "PeriodIssueVal13"

            'Technical Description
            .Add(Of StockDTO)(Function(x) x.STTech.PageNumber, , "Technical Description", "Page Number")
            ' The Technical Description fields are read through the nested STTech object.
            ' PageNumber comes first, followed by twelve text lines.
            .Item(Of StockDTO)(Function(x) x.STTech.PageNumber).PreviousVersionRangeName = "PageNumber"

            ' Text01 to Text12 use upper-case range names "TEXT01" to "TEXT12", and their captions
            ' number the lines the same way.
            .Add(Of StockDTO)(Function(x) x.STTech.Text01, , "Technical Description", "Tech Desc Line 01")
            .Item(Of StockDTO)(Function(x) x.STTech.Text01).PreviousVersionRangeName = "TEXT01"

            .Add(Of StockDTO)(Function(x) x.STTech.Text02, , "Technical Description", "Tech Desc Line 02")
            .Item(Of StockDTO)(Function(x) x.STTech.Text02).PreviousVersionRangeName = "TEXT02"

            .Add(Of StockDTO)(Function(x) x.STTech.Text03, , "Technical Description", "Tech Desc Line 03")
            .Item(Of StockDTO)(Function(x) x.STTech.Text03).PreviousVersionRangeName = "TEXT03"

            .Add(Of StockDTO)(Function(x) x.STTech.Text04, , "Technical Description", "Tech Desc Line 04")
            .Item(Of StockDTO)(Function(x) x.STTech.Text04).PreviousVersionRangeName = "TEXT04"

            .Add(Of StockDTO)(Function(x) x.STTech.Text05, , "Technical Description", "Tech Desc Line 05")
            .Item(Of StockDTO)(Function(x) x.STTech.Text05).PreviousVersionRangeName = "TEXT05"

            .Add(Of StockDTO)(Function(x) x.STTech.Text06, , "Technical Description", "Tech Desc Line 06")
            .Item(Of StockDTO)(Function(x) x.STTech.Text06).PreviousVersionRangeName = "TEXT06"

            .Add(Of StockDTO)(Function(x) x.STTech.Text07, , "Technical Description", "Tech Desc Line 07")
            .Item(Of StockDTO)(Function(x) x.STTech.Text07).PreviousVersionRangeName = "TEXT07"

            .Add(Of StockDTO)(Function(x) x.STTech.Text08, , "Technical Description", "Tech Desc Line 08")
            .Item(Of StockDTO)(Function(x) x.STTech.Text08).PreviousVersionRangeName = "TEXT08"

            .Add(Of StockDTO)(Function(x) x.STTech.Text09, , "Technical Description", "Tech Desc Line 09")
            .Item(Of StockDTO)(Function(x) x.STTech.Text09).PreviousVersionRangeName = "TEXT09"

            .Add(Of StockDTO)(Function(x) x.STTech.Text10, , "Technical Description", "Tech Desc Line 10")
            .Item(Of StockDTO)(Function(x) x.STTech.Text10).PreviousVersionRangeName = "TEXT10"

            .Add(Of StockDTO)(Function(x) x.STTech.Text11, , "Technical Description", "Tech Desc Line 11")
            .Item(Of StockDTO)(Function(x) x.STTech.Text11).PreviousVersionRangeName = "TEXT11"

            .Add(Of StockDTO)(Function(x) x.STTech.Text12, , "Technical Description", "Tech Desc Line 12")
            .Item(Of StockDTO)(Function(x) x.STTech.Text12).PreviousVersionRangeName = "TEXT12"


        End With

        ' The main key is built from the Warehouse selector by GetFullPropertyName, not from a
        ' hand-written string, so it follows the property name if the property is renamed.
        metaData.KeyRange = Prilelia.Excelerator.MetaData.Utils.GetFullPropertyName(Of StockDTO)(Function(x) x.Warehouse)
        ' Product is added as an extra key, so Warehouse and Product together identify a row. Both
        ' are also the two fields whose AddMirrorDownload is turned off above.
        metaData.ExtraKeyRanges.Add(Prilelia.Excelerator.MetaData.Utils.GetFullPropertyName(Of StockDTO)(Function(x) x.Product))

    End Sub

End Class
