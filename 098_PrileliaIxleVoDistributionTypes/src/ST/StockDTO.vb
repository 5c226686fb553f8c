' Carries one stock item, identified by warehouse and product, between services as a WCF data
' contract and through the shared DTO framework that reads each property's DTOField attribute.
' Each serialized property pairs DataMember, which puts it on the wire, with DTOField, which gives
' a display label, often a width, and SpecialProperties flags such as Key, MonthEnd or ComplexType
' for the framework to act on. Most members are flat nullable numbers, dates and strings from the
' main stock record, grouped under comments for stock, bin, EDI, analysis and category details.
' STTech, StockEM, Stockxpg and Stockbin instead hold nested DTOs that are created with the object
' and flagged NewInstanceOnInit and ComplexType, and Stockbin alone also carries DoNotUpdate and
' IgnoreProblemsIfFetchJoinedRecordIsAbsent. The computed Key override ties the class to
' MasterRecordDTO, and the ExpRevCode and PRExpRevDTO members satisfy IExpRevCode.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base


Imports Prilelia.IxleVo.Distribution.Types.DTO
Imports Prilelia.IxleVo.Finance.Types.PR
Imports Prilelia.IxleVo.Common.Types.Data.Master

Namespace ST

    ''' <summary>
    ''' The Namespace given here becomes part of every serialized element name, so a client built
    ''' against this contract stops matching if the namespace changes. The same applies to renaming
    ''' any property marked DataMember, because its name is used on the wire by default.
    ''' DataContract serialization is opt-in, so only DataMember members travel; the Key override
    ''' below has none and is computed wherever it is read. DataContractSerializer runs no
    ''' constructors or property initializers, so the As New nested DTOs can arrive as Nothing when
    ''' a message leaves them out, even though locally built instances always have them.
    ''' </summary>
    <DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
    Public Class StockDTO
        Inherits MasterRecordDTO
        Implements IExpRevCode

#Region "Fields"
        ' STOCK Fields
        <DataMember, DTOField("Warehouse", 2, SpecialProperties.Key)>
        Public Property Warehouse As String


        ''' <summary>
        ''' This is the second half of the composite key. Warehouse and Product are the only
        ''' properties flagged SpecialProperties.Key, and the Key override below joins them in that
        ''' order, so the flags and that override must stay consistent. The width of 20 is not
        ''' applied by Key, which appends Product unpadded. For example, a 20-character product
        ''' under a two-character warehouse gives a 22-character key, and a shorter product gives a
        ''' shorter key.
        ''' </summary>
        <DataMember, DTOField("Product", 20, SpecialProperties.Key)>
        Public Property Product As String


        ''' <summary>
        ''' In the trailing comments, each start and end pair is a position range in the source
        ''' layout followed by its source field name, and the range width is end minus start plus
        ''' one. Here 21 - 40 spans 20 positions, matching the 20 in DTOField, and LongDescription's
        ''' 41 - 80 spans 40, matching its 40. One-character flags such as SerialNumbers (102) take
        ''' a single position. Double?, Integer? and Date? fields each take four positions, for
        ''' example StandardShelfLife 103 - 106, BatchReceipts 119 - 122 and DeliveryDate 127 - 130,
        ''' and these fields pass no width to DTOField.
        ''' </summary>
        <DataMember, DTOField("Description", 20)>
        Public Property Description As String
        ' 21 - 40 : Description

        <DataMember, DTOField("Full Description", 40)>
        Public Property LongDescription As String
        ' 41 - 80 : StockAltDesc


        <DataMember, DTOField("Alpha", 10)>
        Public Property Alpha As String
        ' 81 - 90 : ItemNo


        <DataMember, DTOField("Bin Number", 10)>
        Public Property BinNumber As String
        ' 91 - 100 : BinNumber


        ' Int used
        <DataMember, DTOField("Number of db")>
        Public Property QuantityDecimalPlaces As String
        ' 101        : DPS_Qty


        <DataMember, DTOField("Serial Numbers", 1)>
        Public Property SerialNumbers As String
        ' 102        : SerialNumbers


        <DataMember, DTOField("Standard Shelf Life")>
        Public Property StandardShelfLife As Double?
        ' 103 - 106  : ShelfLife

        <DataMember, DTOField("Bulk issue?", 1)>
        Public Property BulkItem As String
        ' 107        : BulkItem


        <DataMember, DTOField("Traceability")>
        Public Property BatchTraceability As String
        ' 108        : BatchTraceability


        <DataMember, DTOField("Stock Type")>
        Public Property StockType As String
        ' 109 - 114 	: StockType


        <DataMember, DTOField("Stock Take Tolerance")>
        Public Property StockTakeToleran As Double?
        ' 115 - 118 	: TakeTolerance


        <DataMember, DTOField("Batch Receipts")>
        Public Property BatchReceipts As Integer?
        ' 119 - 122 	: BatchReceipts

        <DataMember, DTOField("Current Price")>
        Public Property CurrentCost As Double?
        ' 123 - 126 	: LastCost

        ' Note: Dlwhen is not a month end field
        <DataMember, DTOField("Delivery Date", SpecialProperties.MonthEnd)>
        Public Property DeliveryDate As Date?
        ' 127 - 130	: Dlwhen

        <DataMember, DTOField("Spare 01")>
        Public Property Spare01 As Double?
        ' 131 - 134	: Dummy

        <DataMember, DTOField("Spare 02")>
        Public Property Spare02 As Double?
        ' 135 - 138	: Dummy

        <DataMember, DTOField("Spare 03")>
        Public Property Spare03 As Double?
        ' 139 - 142	: Dummy

        <DataMember, DTOField("Spare 04")>
        Public Property Spare04 As Double?
        ' 143 - 146	: Dummy

        <DataMember, DTOField("Spare 05")>
        Public Property Spare05 As Double?
        ' 147 - 150	: Dummy

        <DataMember, DTOField("Spare 06")>
        Public Property Spare06 As Double?
        ' 151 - 154	: Dummy

        <DataMember, DTOField("Spare 07")>
        Public Property Spare07 As Double?
        ' 155 - 158	: Dummy

        <DataMember, DTOField("Spare 08")>
        Public Property Spare08 As Double?
        ' 159 - 162	: Dummy

        <DataMember, DTOField("Spare 09")>
        Public Property Spare09 As Double?
        ' 163 - 166	: Dummy

        <DataMember, DTOField("Spare 10")>
        Public Property Spare10 As Double?
        ' 167 - 170	: Dummy

        <DataMember, DTOField("Holding Cost")>
        Public Property HoldingCost As Double?
        ' 171 - 174 	: HoldingCost


        <DataMember, DTOField("Inspect Cycle")>
        Public Property InspectCycle As Integer?
        ' 175 - 178 	: InspCycle


        <DataMember, DTOField("Issue Date", SpecialProperties.MonthEnd)>
        Public Property IssueDate As Date?
        ' 179 - 182 	: LastSold

        <DataMember, DTOField("Last Revalue", SpecialProperties.MonthEnd)>
        Public Property LastRevalue As Date?
        ' 183 - 186 	: LastReValDate


        <DataMember, DTOField("Queue Sequence")>
        Public Property QueueSequence As String
        ' 187        : QueueNoSeq

        <DataMember, DTOField("Reorder Days")>
        Public Property ReorderDays As Double?
        ' 188 - 191 	: IncludeReorder


        <DataMember, DTOField("Spare 2")>
        Public Property Spare2 As String
        ' 192 - 211  : Dummy

        <DataMember, DTOField("Spare Integer")>
        Public Property SpareInteger As Integer?
        ' 212 - 215 	: Dummy

        <DataMember, DTOField("Total Standard Cost")>
        Public Property StandardCost As Double?
        ' 216 - 219 	: StdTotalCost

        <DataMember, DTOField("Stock Date", SpecialProperties.MonthEnd)>
        Public Property StockDate As Date?
        ' 220 - 223 	: StockDate


        <DataMember, DTOField("Old Vat Code", 1)>
        Public Property OldVatCode As String
        ' 224        : TaxCode

        <DataMember, DTOField("Sub On cost")>
        Public Property SubOncost As Double?
        ' 225 - 228 	: SubontractMargin

        <DataMember, DTOField("Stock Unit", 10)>
        Public Property UnitCode As String
        ' 229 - 238  : UnitOfSale

        <DataMember, DTOField("Weight/Unit (Max)")>
        Public Property Weight As Double?
        ' 239 - 242 	: UnitWeight
        <DataMember, DTOField("Weight/Unit (Min)")>
        Public Property WeightLow As Double?

        ''' <summary>
        ''' Weight's comment ends at 242 and this field's comment starts at 247. That leaves 243 -
        ''' 246, the four positions of a Double? field, for WeightLow, which is declared between
        ''' them without an offset comment of its own. As with the other numeric fields, the Double?
        ''' type lets Nothing mean "no value supplied", which is distinct from 0. Code that totals
        ''' or compares prices has to decide how to treat Nothing rather than assume a number is
        ''' present.
        ''' </summary>
        <DataMember, DTOField("Wholesale Price")>
        Public Property WholesalePrice As Double?
        ' 247 - 250 	: ProfitMargin

        <DataMember, DTOField("Worder Allocations")>
        Public Property WorderAllocations As Double?
        ' 251 - 254 	: WorderAlocs


        ' StockXpf
        <DataMember, DTOField("STTech", SpecialProperties.NewInstanceOnInit Or SpecialProperties.ComplexType)>
        Public Property STTech As New SttechDTO


        ' StockEm
        <DataMember, DTOField("StockEM", SpecialProperties.NewInstanceOnInit Or SpecialProperties.ComplexType)>
        Public Property StockEM As New StockEMDTO


        ' StockXpg
        <DataMember, DTOField("Stockxpg", SpecialProperties.NewInstanceOnInit Or SpecialProperties.ComplexType)>
        Public Property Stockxpg As New StockxpgDTO


        ' STOCK BIN Fields
        ' STOCKBIN record
        <DataMember, DTOField("Stockbin", 0, SpecialProperties.NewInstanceOnInit Or SpecialProperties.ComplexType Or SpecialProperties.DoNotUpdate Or SpecialProperties.IgnoreProblemsIfFetchJoinedRecordIsAbsent)>
        Public Property Stockbin As New StockBinDTO
        ' 258 - 287 	: Alternatives


        ' STOCKEDI DETAILS
        ' Note: Detailstraining is Analysis A
        <DataMember, DTOField("Alternatives 01", 22)>
        Public Property Alternatives01 As String

        ''' <summary>
        ''' Alternatives 01 to 10 are ten plain strings of width 22 that carry no SpecialProperties
        ''' flags. The framework therefore handles them as ordinary fields, unlike the key
        ''' properties above or the nested Stockbin record just before them. None of them has a
        ''' trailing offset comment, so the position scheme used elsewhere in this class gives no
        ''' individual location for any of them.
        ''' </summary>
        <DataMember, DTOField("Alternatives 02", 22)>
        Public Property Alternatives02 As String

        <DataMember, DTOField("Alternatives 03", 22)>
        Public Property Alternatives03 As String

        <DataMember, DTOField("Alternatives 04", 22)>
        Public Property Alternatives04 As String

        <DataMember, DTOField("Alternatives 05", 22)>
        Public Property Alternatives05 As String

        <DataMember, DTOField("Alternatives 06", 22)>
        Public Property Alternatives06 As String

        <DataMember, DTOField("Alternatives 07", 22)>
        Public Property Alternatives07 As String

        <DataMember, DTOField("Alternatives 08", 22)>
        Public Property Alternatives08 As String

        <DataMember, DTOField("Alternatives 09", 22)>
        Public Property Alternatives09 As String

        ''' <summary>
        ''' This is the last of the ten alternatives. The two-digit suffix in each label matches the
        ''' suffix in its property name across the whole run, so any new entry should keep that
        ''' pairing. After this point the position comments resume at 288 with AnalysisA, the first
        ''' field after the single 258 - 287 comment placed under Stockbin.
        ''' </summary>
        <DataMember, DTOField("Alternatives 10", 22)>
        Public Property Alternatives10 As String


        ' ANALYSIS CODES
        <DataMember, DTOField("Product Group A", 10)>
        Public Property AnalysisA As String
        ' 288 - 297 	: Analysis

        <DataMember, DTOField("Product Group B", 10)>
        Public Property AnalysisB As String
        ' 298 - 307 	: BAnalysis

        <DataMember, DTOField("Product Group C", 10)>
        Public Property AnalysisC As String
        ' 308 - 317 	: CAnalysis

        <DataMember, DTOField("Stock G/L Category", 3)>
        Public Property AnalysisXRef As String
        ' 318 - 320 	: AnalysisXRef

        <DataMember, DTOField("Sales G/L Category", 3)>
        Public Property NominalKey As String
        ' 321 - 323 	: SaleCode

        <DataMember, DTOField("Purchase G/L Category", 3)>
        Public Property PurchaseKey As String
        ' 324 - 326 	: PurchaseCode

        <DataMember, DTOField("Vat Type", 10)>
        Public Property StockVatType As String
        ' 327 - 336  : VatType

        <DataMember, DTOField("ABC Rating", 1)>
        Public Property AbcCategory As String
        ' 337 - 338 	: ABCCategory


        ' STOCKCAT DETAILS
        ' Some comes from XElideDist.Types.StockCat
        <DataMember, DTOField("SOP Discount Code", 8)>
        Public Property Discount As String
        ' 339 - 346 	: Discount


        <DataMember, DTOField("POP Discount Code", 8)>
        Public Property PricingDiscount As String
        ' 347 - 354 	: CatDisc_1


        <DataMember, DTOField("Reorder Level")>
        Public Property MinimumStockLevel As Double?
        ' 355 - 358 	: ReorderLevel


        <DataMember, DTOField("Safety Level")>
        Public Property SafetyStockLevel As Double?
        ' 359 - 362 	: BufferLevel


        <DataMember, DTOField("Maximum Level")>
        Public Property MaximumStockLevel As Double?
        ' 363 - 366 	: MaxLevel


        <DataMember, DTOField("Lead Time")>
        Public Property LeadTime As Double?
        ' 367 - 370 	: LeadTime


        <DataMember, DTOField("Review Days")>
        Public Property ReviewDays As Double?
        ' 371 - 374 	: ReworkCost

        <DataMember, DTOField("Safety Days")>
        Public Property SafetyDays As Double?
        ' 375 - 378 	: PackageCost

        <DataMember, DTOField("Admin Cost")>
        Public Property AdminCost As Double?
        ' 379 - 382 	: AdminCost

        <DataMember, DTOField("Inspection Yield")>
        Public Property InspectionYield As Double?
        ' 383 - 386 	: InspYield


        <DataMember, DTOField("Inventory Type")>
        Public Property InventoryType As String
        ' 387 - 390 	: InvType


        <DataMember, DTOField("Replenishment Category")>
        Public Property ReplenishCategory As String
        ' 391 - 394 	: ReCategory


        <DataMember, DTOField("Held")>
        Public Property Held As String
        ' 395 - 395	: AutoPO

        <DataMember, DTOField("Obsolete")>
        Public Property Obsolete As String
        ' 396 - 396	: Obsolete


        <DataMember, DTOField("Economic Reorder Quantity")>
        Public Property EconomicReorderQ As Double?
        ' 397 - 400 	: ERQ


        <DataMember, DTOField("Reorder level freeze", 1)>
        Public Property ReorderFreeze As String
        ' 401 - 401 	: ReFreeze


        <DataMember, DTOField("Reorder increment quantity")>
        Public Property ReorderIncrementQuantity As Double?
        ' 402 - 405 	: ReIncrQty


        <DataMember, DTOField("Reorder batching mode")>
        Public Property ReorderBatchingMode As String
        ' 406 - 406 	: ReBatching


        <DataMember, DTOField("MRP safety level", 1)>
        Public Property MRPSafetyLevel As String
        ' 407 - 407 	: SafeStock

        <DataMember, DTOField("Make Or Buy")>
        Public Property MakeOrBuy As String
        ' 408 - 408 	: MakeOrBuy

        <DataMember, DTOField("Fixed period days")>
        Public Property Spare As String
        ' 409 - 411 	: MakeCost1

        <DataMember, DTOField("Expected P&R Yield")>
        Public Property ExpectedPRYield As Double?
        ' 412 - 415 	: MakeCost2


        <DataMember, DTOField("Preferred Supplier", 8)>
        Public Property Supplier As String
        ' 416 - 423 	: Supplier


        <DataMember, DTOField("Last Supplier", 8)>
        Public Property LastSupplier As String
        ' 424 - 431 	: LastSupp

        <DataMember, DTOField("Buyer ID")>
        Public Property BuyerId As String
        ' 432 - 441 	: BuyerID


        <DataMember, DTOField("Level Of Detail")>
        Public Property LevelOfDetail As String
        ' 442 - 442 	: LoDFigure

        <DataMember, DTOField("Lowest Usage Depth", SpecialProperties.MonthEnd)>
        Public Property LowestUsageDepth As Integer?
        ' 443 - 446	: LowestLevel


        <DataMember, DTOField("Packaging")>
        Public Property Packaging As String
        ' 447 - 449 	: Packaging

        <DataMember, DTOField("Shipping Category")>
        Public Property ShippingCategory As String
        ' 450 - 454 	: ShipCat

        <DataMember, DTOField("Standard Material")>
        Public Property StandardMaterial As Double?
        ' 455 - 458 	: StdMatlCost

        <DataMember, DTOField("Standard Overhead")>
        Public Property StandardOverhead As Double?
        ' 459 - 462 	: StdOverhead

        <DataMember, DTOField("Standard Labour")>
        Public Property StandardLabour As Double?
        ' 463 - 466 	: StdLabor

        <DataMember, DTOField("Standard Outwork")>
        Public Property StandardSubcontra As Double?
        ' 467 - 470 	: StdSubcontra

        <DataMember, DTOField("Current Labour")>
        Public Property CurrentLabour As Double?
        ' 471 - 474 	: CurrLabor

        <DataMember, DTOField("Current Material")>
        Public Property CurrentMaterial As Double?
        ' 475 - 478 	: CurrMatl

        <DataMember, DTOField("Current Overhead")>
        Public Property CurrentOverhead As Double?
        ' 479 - 482 	: CurrOverhead

        <DataMember, DTOField("Current Outwork")>
        Public Property CurrentSubContract As Double?
        ' 483 - 486 	: CurrSubcontra

        <DataMember, DTOField("Material On Cost %")>
        Public Property MaterialOnCost As Double?
        ' 487 - 490 	: MatlOnCost

        <DataMember, DTOField("Overhead On Cost %")>
        Public Property OverheadOnCost As Double?
        ' 491 - 494 	: OverheadOnCost

        <DataMember, DTOField("Labour On Cost %")>
        Public Property LabourOnCost As Double?
        ' 495 - 498 	: LaborOnCost

        <DataMember, DTOField("Standard Cost Freeze")>
        Public Property StandardCostFreeze As String
        ' 499 - 499	: StdFreeze

        <DataMember, DTOField("VAT on price")>
        Public Property VatInclusive As String
        ' 500        : VatInclusive

        <DataMember, DTOField("Standard Price")>
        Public Property Price As Double?
        ' 501 - 504 	: UnitPrice

        <DataMember, DTOField("Standard Selling Units")>
        Public Property StandardSellingUnits As String
        ' 505 - 514 	: StdSellingUnit

        <DataMember, DTOField("Standard Selling Factor")>
        Public Property StandardSellingFactor As Double?
        ' 515 - 518 	: StdSellingFactor

        <DataMember, DTOField("Despatch Units")>
        Public Property DespatchUnits As String
        ' 519 - 528  : DespUnit

        <DataMember, DTOField("Expected Cost")>
        Public Property ExpectedCost As Double?
        ' 529 - 532 	: VarianceAc

        <DataMember, DTOField("Standard Buying Units")>
        Public Property StandardBuyingUnit As String
        ' 533 - 542 	: StdBuyUnit

        <DataMember, DTOField("Standard Buying Factor")>
        Public Property StandardBuyingFactor As Double?
        ' 543 - 546 	: StdBuyFactor

        <DataMember, DTOField("Despatch Unit Use")>
        Public Property DespatchUnitUse As String
        ' 547 - 550 	: DespUnitUse

        <DataMember, DTOField("Stock Height")>
        Public Property StockHeight As Double?
        ' 551 - 554 	: StockHeight

        <DataMember, DTOField("Stock Length")>
        Public Property StockLength As Double?
        ' 555 - 558 	: StockLength

        <DataMember, DTOField("Stock Width")>
        Public Property StockWidth As Double?
        ' 559 - 562 	: StockWidth

        <DataMember, DTOField("Height Unit")>
        Public Property UnitHeight As String
        ' 563 - 572  : HeightUnit

        <DataMember, DTOField("Length Unit")>
        Public Property UnitLength As String
        ' 573 - 582  : LengthUnit

        <DataMember, DTOField("Width Unit")>
        Public Property UnitWidth As String
        ' 583 - 592  : WidthUnit

        <DataMember, DTOField("Drawing Number")>
        Public Property DrawingNumber As String
        ' 593 - 622 	: DraftCode


        <DataMember, DTOField("Catalogue Number")>
        Public Property CatalogueNumber As String
        ' 623 - 636	: CatalogueNumber

        <DataMember, DTOField("Supersession")>
        Public Property Supersession As String
        ' 637 - 644 	: Supersession

        <DataMember, DTOField("Supersession Date")>
        Public Property SupersessionDate As Date?
        ' 645 - 648 	: SupersessionDate


        <DataMember, DTOField("Period Demand 01", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand01 As Double?
        ' 649 - 652 	: PeriodDem01

        <DataMember, DTOField("Period Demand 02", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand02 As Double?
        ' 653 - 656 	: PeriodDem02

        <DataMember, DTOField("Period Demand 03", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand03 As Double?
        ' 657 - 660 	: PeriodDem03

        <DataMember, DTOField("Period Demand 04", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand04 As Double?
        ' 661 - 664 	: PeriodDem04

        <DataMember, DTOField("Period Demand 05", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand05 As Double?
        ' 665 - 668 	: PeriodDem05

        <DataMember, DTOField("Period Demand 06", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand06 As Double?
        ' 669 - 672 	: PeriodDem06

        <DataMember, DTOField("Period Demand 07", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand07 As Double?
        ' 673 - 676 	: PeriodDem07

        <DataMember, DTOField("Period Demand 08", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand08 As Double?
        ' 677 - 680 	: PeriodDem08

        <DataMember, DTOField("Period Demand 09", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand09 As Double?
        ' 681 - 684 	: PeriodDem09

        <DataMember, DTOField("Period Demand 10", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand10 As Double?
        ' 685 - 688 	: PeriodDem10

        <DataMember, DTOField("Period Demand 11", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand11 As Double?
        ' 689 - 692 	: PeriodDem11

        <DataMember, DTOField("Period Demand 12", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand12 As Double?
        ' 693 - 696 	: PeriodDem12

        <DataMember, DTOField("Period Demand 13", SpecialProperties.MonthEnd)>
        Public Property PeriodDemand13 As Double?
        ' 697 - 700 	: PeriodDem13

        <DataMember, DTOField("Period Issue Quantity 01", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity01 As Double?
        ' 701 - 704 	: QtyLast01

        <DataMember, DTOField("Period Issue Quantity 02", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity02 As Double?
        ' 705 - 708 	: QtyLast02

        <DataMember, DTOField("Period Issue Quantity 03", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity03 As Double?
        ' 709 - 712 	: QtyLast03

        <DataMember, DTOField("Period Issue Quantity 04", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity04 As Double?
        ' 713 - 716 	: QtyLast04

        <DataMember, DTOField("Period Issue Quantity 05", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity05 As Double?
        ' 717 - 720 	: QtyLast05

        <DataMember, DTOField("Period Issue Quantity 06", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity06 As Double?
        ' 721 - 724 	: QtyLast06

        <DataMember, DTOField("Period Issue Quantity 07", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity07 As Double?
        ' 725 - 728 	: QtyLast07

        <DataMember, DTOField("Period Issue Quantity 08", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity08 As Double?
        ' 729 - 732 	: QtyLast08

        <DataMember, DTOField("Period Issue Quantity 09", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity09 As Double?
        ' 733 - 736 	: QtyLast09

        <DataMember, DTOField("Period Issue Quantity 10", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity10 As Double?
        ' 737 - 740 	: QtyLast10

        <DataMember, DTOField("Period Issue Quantity 11", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity11 As Double?
        ' 741 - 744 	: QtyLast11

        <DataMember, DTOField("Period Issue Quantity 12", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity12 As Double?
        ' 745 - 748 	: QtyLast12

        <DataMember, DTOField("Period Issue Quantity 13", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueQuantity13 As Double?
        ' 749 - 752 	: QtyLast13

        <DataMember, DTOField("Period Issue Value 01", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue01 As Double?
        ' 753 - 756 	: ValLast01

        <DataMember, DTOField("Period Issue Value 02", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue02 As Double?
        ' 757 - 760 	: ValLast02

        <DataMember, DTOField("Period Issue Value 03", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue03 As Double?
        ' 761 - 764 	: ValLast03

        <DataMember, DTOField("Period Issue Value 04", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue04 As Double?
        ' 765 - 768 	: ValLast04

        <DataMember, DTOField("Period Issue Value 05", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue05 As Double?
        ' 769 - 772 	: ValLast05

        <DataMember, DTOField("Period Issue Value 06", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue06 As Double?
        ' 773 - 776 	: ValLast06

        <DataMember, DTOField("Period Issue Value 07", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue07 As Double?
        ' 777 - 780 	: ValLast07

        <DataMember, DTOField("Period Issue Value 08", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue08 As Double?
        ' 781 - 784 	: ValLast08

        <DataMember, DTOField("Period Issue Value 09", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue09 As Double?
        ' 785 - 788 	: ValLast09

        <DataMember, DTOField("Period Issue Value 10", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue10 As Double?
        ' 789 - 792 	: ValLast10

        <DataMember, DTOField("Period Issue Value 11", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue11 As Double?
        ' 793 - 796 	: ValLast11

        <DataMember, DTOField("Period Issue Value 12", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue12 As Double?
        ' 797 - 800 	: ValLast12

        <DataMember, DTOField("Period Issue Value 13", SpecialProperties.MonthEnd)>
        Public Property PeriodIssueValue13 As Double?
        ' 801 - 804 	: ValLast13

        <DataMember, DTOField("Physical Quantity", SpecialProperties.MonthEnd)>
        Public Property PhysicalQuantity As Double?
        ' 805 - 808 	: PhysicalQty

        <DataMember, DTOField("Allocated Quantity", SpecialProperties.MonthEnd)>
        Public Property AllocatedQuantity As Double?
        ' 809 - 812 	: AllocQty

        <DataMember, DTOField("Forward Order Quantity", SpecialProperties.MonthEnd)>
        Public Property ForwardOrderQuantity As Double?
        ' 813 - 816 	: ForwardOrderQty

        <DataMember, DTOField("Back Order Quantity", SpecialProperties.MonthEnd)>
        Public Property BackOrderQuantity As Double?
        ' 817 - 820 	: BackOrderQty

        <DataMember, DTOField("On Order Quantity", SpecialProperties.MonthEnd)>
        Public Property OnOrderQuantity As Double?
        ' 821 - 824 	: OnOrderQty

        <DataMember, DTOField("Uninspected Quantity", SpecialProperties.MonthEnd)>
        Public Property UninspectedQuantity As Double?
        ' 825 - 828 	: UninspectQty

        <DataMember, DTOField("MTD Sales", SpecialProperties.MonthEnd)>
        Public Property MonthToDate01 As Double?
        ' 831 - 834 	: MTDType01

        <DataMember, DTOField("MTD Issues", SpecialProperties.MonthEnd)>
        Public Property MonthToDate02 As Double?
        ' 835 - 838 	: MTDType02

        <DataMember, DTOField("MTD Goods In", SpecialProperties.MonthEnd)>
        Public Property MonthToDate03 As Double?
        ' 839 - 842 	: MTDType03

        <DataMember, DTOField("MTD Adjustments", SpecialProperties.MonthEnd)>
        Public Property MonthToDate04 As Double?
        ' 843 - 846 	: MTDType04

        <DataMember, DTOField("MTD Transfers", SpecialProperties.MonthEnd)>
        Public Property MonthToDate05 As Double?
        ' 847 - 850 	: MTDType05

        <DataMember, DTOField("MTD Scrapped", SpecialProperties.MonthEnd)>
        Public Property MonthToDate06 As Double?
        ' 851 - 854 	: MTDType06

        <DataMember, DTOField("MTD Receipts", SpecialProperties.MonthEnd)>
        Public Property MonthToDate07 As Double?
        ' 855 - 858 	: MTDType07

        <DataMember, DTOField("MTD Returns", SpecialProperties.MonthEnd)>
        Public Property MonthToDate08 As Double?
        ' 859 - 862 	: MTDType08

        <DataMember, DTOField("MTD Dekits", SpecialProperties.MonthEnd)>
        Public Property MonthToDate09 As Double?
        ' 863 - 866 	: MTDType09

        <DataMember, DTOField("MTD Reworks", SpecialProperties.MonthEnd)>
        Public Property MonthToDate10 As Double?
        ' 867 - 870 	: MTDType10

        <DataMember, DTOField("YTD Sales", SpecialProperties.MonthEnd)>
        Public Property YearToDate01 As Double?
        ' 871 - 874 	: YTDType01

        <DataMember, DTOField("YTD Issues", SpecialProperties.MonthEnd)>
        Public Property YearToDate02 As Double?
        ' 875 - 878 	: YTDType02

        <DataMember, DTOField("YTD Goods In", SpecialProperties.MonthEnd)>
        Public Property YearToDate03 As Double?
        ' 879 - 882 	: YTDType03

        <DataMember, DTOField("YTD Adjustments", SpecialProperties.MonthEnd)>
        Public Property YearToDate04 As Double?
        ' 883 - 886 	: YTDType04

        <DataMember, DTOField("YTD Transfers", SpecialProperties.MonthEnd)>
        Public Property YearToDate05 As Double?
        ' 887 - 890 	: YTDType05

        <DataMember, DTOField("YTD Scrapped", SpecialProperties.MonthEnd)>
        Public Property YearToDate06 As Double?
        ' 891 - 894 	: YTDType06

        <DataMember, DTOField("YTD Receipts", SpecialProperties.MonthEnd)>
        Public Property YearToDate07 As Double?
        ' 895 - 898 	: YTDType07

        <DataMember, DTOField("YTD Returns", SpecialProperties.MonthEnd)>
        Public Property YearToDate08 As Double?
        ' 899 - 902 	: YTDType08

        <DataMember, DTOField("YTD Dekits", SpecialProperties.MonthEnd)>
        Public Property YearToDate09 As Double?
        ' 903 - 906 	: YTDType09

        <DataMember, DTOField("YTD Reworks", SpecialProperties.MonthEnd)>
        Public Property YearToDate10 As Double?
        ' 907 - 910 	: YTDType10

        <DataMember, DTOField("Last 3 months sales (1)", SpecialProperties.MonthEnd)>
        Public Property PreviousSaleValue1 As Double?
        ' 911 - 914 	:PrevSalVal1

        <DataMember, DTOField("Last 3 months sales (2)", SpecialProperties.MonthEnd)>
        Public Property PreviousSaleValue2 As Double?
        ' 915 - 918 	:PrevSalVal2

        <DataMember, DTOField("Last 3 months sales (3)", SpecialProperties.MonthEnd)>
        Public Property PreviousSaleValue3 As Double?
        ' 919 - 922 	:PrevSalVal3

        <DataMember, DTOField("4 months average", SpecialProperties.MonthEnd)>
        Public Property AverageSalesValue As Double?
        ' 923 - 926 	: AvgSalesVal


        ' Nominal account code for PR Purchases
        <DataMember, DTOField("Exp./Rev. code")>
        Public Property ExpRevCode As String Implements IExpRevCode.ExpRevCode

#End Region

        ''' <summary>
        ''' Overrides the base record key by building it from the two Key-flagged properties,
        ''' warehouse first. Because it is computed on each read and has no DataMember, it cannot
        ''' drift out of step with those fields and is not serialized. Reading it requires Warehouse
        ''' to be set, because PadRight is called on it directly, and a Nothing warehouse raises
        ''' NullReferenceException. A Nothing Product adds nothing, because VB string + treats
        ''' Nothing as an empty string.
        ''' </summary>
        Public Overrides ReadOnly Property Key As String
            Get
                ' Padding the warehouse to two characters fixes where the product starts, so
                ' different pairs cannot merge into one key. For example, warehouse "A" with
                ' product "1X" gives "A 1X", while warehouse "A1" with product "X" gives "A1X";
                ' without the padding both would give "A1X". PadRight never shortens a string, so
                ' a warehouse longer than two characters is kept whole. Warehouse "ABC" with
                ' product "P1" gives "ABCP1", and the product then no longer starts at the third
                ' character.
                Return Me.Warehouse.PadRight(2) + Me.Product
            End Get
        End Property

        ''' <summary>
        ''' This is the second member of IExpRevCode, alongside the ExpRevCode string declared
        ''' above. Unlike the nested DTOs declared with As New, it has no initializer, so it stays
        ''' Nothing until something assigns it, and callers reaching it through the interface must
        ''' allow for that. Its DTOField flags, NotInUse Or IgnoreProperty, are read by the DTO
        ''' framework. DataMember alone decides serialization, however, so the property remains part
        ''' of the data contract and travels whenever it is set.
        ''' </summary>
        <DataMember, DTOField("PR.Exp.Rev - Ref #7 (Code)", SpecialProperties.NotInUse Or SpecialProperties.IgnoreProperty)>
        Public Property PRExpRevDTO As PRExpRevDTO Implements IExpRevCode.PRExpRevDTO

    End Class
End Namespace
