''' <summary>
''' Values are set explicitly, so reordering members leaves their numbers unchanged.
''' </summary>
Public Enum ExpenseOrRevCodeEnum
    ExpenseOnly = 0  'Filters only expense codes in validator
    RevenueOnly = 1  'Filters only revenue codes in validator
    BothTypes = 2    'Does not filter
End Enum
