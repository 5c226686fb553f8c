' Exposes the API's metadata, built by DTOUtils from the CostOfSaleCodesBaseDTO type on each
' GetMetaData call.
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales

Public Class MetaDataSource
    Implements Prilelia.API.Types.Interfaces.IMetaDataSource

    Public Function GetMetaData() As Prilelia.API.Types.MetaData.MetaDataDefinition Implements Prilelia.API.Types.Interfaces.IMetaDataSource.GetMetaData
        Return API.Framework.MetaData.DTOUtils.GetDTOInformation(GetType(CostOfSaleCodesBaseDTO))
    End Function

End Class
