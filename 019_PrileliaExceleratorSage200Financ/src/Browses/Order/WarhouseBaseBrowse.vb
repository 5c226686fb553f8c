' Abstract warehouse browse for orders that adds nothing to Warehouses, so it must be subclassed
' before use.
Imports Prilelia.Excelerator.Sage200.Browses.Stocks
Imports Prilelia.Excelerator.UI
Imports Prilelia.Excelerator.Sage200.Shared
Imports Prilelia.Excelerator.Sage200.Shared.Browses

Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Order

    Public MustInherit Class WarhouseBaseBrowse
        Inherits Warehouses

    End Class

End Namespace
