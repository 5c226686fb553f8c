' Supplies this module's metadata definition, which DTOUtils builds from the CBReceiptsBaseDTO
' type.
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.API.Framework.MetaData
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData

Public Class MetaDataSource
    Implements IMetaDataSource

    Public Function GetMetaData() As MetaDataDefinition Implements IMetaDataSource.GetMetaData
        Return DTOUtils.GetDTOInformation(GetType(CBReceiptsBaseDTO))
    End Function
End Class
