' Four tax code filter choices, each pinned to a fixed integer value.
Namespace Prilelia.Sage200.Finance.Server
  Public Enum TaxCodeFilter As Integer
    Sales = 0
    Purchase = 1
    Both = 2
    Empty = 3
  End Enum
End Namespace
