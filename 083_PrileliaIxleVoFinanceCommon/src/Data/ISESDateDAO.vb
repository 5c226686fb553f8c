' Parameterless read of a single SESDateDTO.
Imports Prilelia.IxleVo.Finance.Types

Namespace Data
    Public Interface ISESDateDAO
        Function GetData() As SESDateDTO
    End Interface
End Namespace
