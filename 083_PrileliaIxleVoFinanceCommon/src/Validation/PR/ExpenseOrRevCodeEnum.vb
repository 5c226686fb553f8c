' Values run from 0 to 2, and BothTypes is 2, not ExpenseOnly Or RevenueOnly, which is 1.
Namespace Validation.PR
    Public Enum ExpenseOrRevCodeEnum
        ExpenseOnly = 0
        RevenueOnly = 1
        BothTypes = 2
    End Enum
End Namespace
