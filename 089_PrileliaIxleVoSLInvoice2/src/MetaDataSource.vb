Imports Prilelia.API.Framework.MetaData
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.IxleVo.Finance.Types.SL.DTO

''' <summary>
''' Supplies metadata through the IMetaDataSource contract, and the definition is whatever
''' DTOUtils.GetDTOInformation reads from the DTO type.
''' </summary>
Public Class MetaDataSource
    Implements IMetaDataSource

    ''' <summary>
    ''' No result is cached in this class, so every call goes to DTOUtils.
    ''' </summary>
    Public Function GetMetaData() As MetaDataDefinition Implements IMetaDataSource.GetMetaData
        ' Metadata is built from the SLInvoiceBaseDTO type.
        Return DTOUtils.GetDTOInformation(GetType(SLInvoiceBaseDTO))
    End Function
End Class
