''' <summary>
''' Defines fixed display-name strings for groups of stock item details, such as unit, ledger,
''' costing, inventory policy and technical description, so that code can refer to each group
''' through one shared constant. Two of the names are marked as downloads.
''' </summary>
Friend Module GroupNames
    Public Const UnitDetails As String = "Unit Details"
    Public Const ProductGroups As String = "Product Groups"
    Public Const LedgerDetails As String = "Ledger Details"
    Public Const ECDetails As String = "EC Details"
    Public Const SupersessionsAlternatives As String = "Supersessions & Alternatives"
    Public Const Dimensions As String = "Dimensions"
    Public Const CostingPricing As String = "Costing & Pricing"
    Public Const InventoryPolicy As String = "Inventory Policy"
    Public Const StockStatus As String = "Stock Status (download)"
    Public Const PeriodUsages As String = "Period Usages (download)"
    Public Const ProjectAccounting As String = "Project Accounting"
    Public Const TechnicalDescription As String = "Technical Description"

End Module
