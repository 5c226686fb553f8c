' Declares JournalType as a class with no members of its own.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces

Public Class JournalType

End Class
