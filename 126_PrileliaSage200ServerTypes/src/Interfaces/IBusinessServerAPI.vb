' Contract for a business server: Validate returns error messages for a batch DTO, and Save
' returns a batch DTO.
Imports Prilelia.DTO.Base

Namespace Interfaces
Public Interface IBusinessServerAPI

#Region "Methods"
    Function Save(batchDTO As MainBusinessDTO) As MainBusinessDTO
    Function Validate(batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO)
#End Region

End Interface
End Namespace
