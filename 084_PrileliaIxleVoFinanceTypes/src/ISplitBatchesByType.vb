' Split takes and returns a non-generic IEnumerable, and HasMixedBatches is a Sub that takes a
' MainBusinessDTO.
Imports System.Collections
Imports Prilelia.DTO.Base

Public Interface ISplitBatchesByType

    Function Split(baseDTO As IEnumerable) As IEnumerable

    Sub HasMixedBatches(baseDTO As MainBusinessDTO)

End Interface
