' Declares an empty AccessPerms class and two empty namespace blocks.
Imports Prilelia.IxleVo.Finance.Types
Public Class AccessPerms
    

End Class

Namespace Global.Prilelia.IxleVo.Common.Types
End Namespace
Namespace Global.Prilelia.IxleVo.Studio.Types
End Namespace
