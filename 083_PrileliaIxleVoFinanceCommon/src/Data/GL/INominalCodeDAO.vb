' Specializes IGLCodeDAO to a PostingCodeDTO type with PostingCodeDownloadDTO and adds one Boolean
' property. The non-generic form below fixes T to PostingCodeDTO itself.
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Data.GL
    Public Interface INominalCodeDAO(Of T As PostingCodeDTO)
        Inherits IGLCodeDAO(Of T, PostingCodeDownloadDTO)

        Property GetDa0567 As Boolean
    End Interface

    ''' <summary>
    ''' The nominal codes DAO over PostingCodeDTO.
    ''' </summary>
    Public Interface INominalCodeDAO
        Inherits INominalCodeDAO(Of PostingCodeDTO)
    End Interface
End Namespace
