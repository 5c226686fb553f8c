' Bin states, with Empty being zero and therefore the default value.
Namespace Stock
  Public Enum BinStatus
    Empty = 0
    Active = 1
    Full = 2
    Frozen = 3
    Expired = 4
  End Enum
End Namespace
