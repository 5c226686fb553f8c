' Describes the supplier price list data shape to the metadata framework by returning the DTO
' information read from SupplierPriceListBaseDTO.
Imports Prilelia.API.Framework.MetaData
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.Sage200.Finance.Server.Types.PriceList

Public Class MetaDataSource
    Implements IMetaDataSource

    ''' <inheritdoc/>
    Public Function GetMetaData() As MetaDataDefinition Implements IMetaDataSource.GetMetaData
        Return DTOUtils.GetDTOInformation(GetType(SupplierPriceListBaseDTO))
    End Function
End Class
