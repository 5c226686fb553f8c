Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core

''' <summary>
''' Prepares the batches of a finance base DTO before they are validated and saved.
''' </summary>
Public Interface IBatchSplitter
    Sub Split(Of TBatch)(baseDTO As MainBusinessDTO, batches As IChildrenList)
End Interface
