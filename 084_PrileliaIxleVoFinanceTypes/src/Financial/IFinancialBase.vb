' Exposes a read-only batch list and a DontSave flag that callers can set.
Imports Prilelia.DTO.Base.Core

Namespace Financial
Public Interface IFinancialBase

    ReadOnly Property BatchList As IFinancialBatchList

    Property DontSave As Boolean

End Interface
End Namespace
