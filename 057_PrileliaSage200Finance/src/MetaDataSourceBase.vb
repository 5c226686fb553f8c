' Builds a metadata definition for the type argument TBase by passing its Type to
' DTOUtils.GetDTOInformation, so subclasses only choose TBase.
Imports Prilelia.API.Framework.MetaData
Imports Prilelia.API.Types.Interfaces

Public MustInherit Class MetaDataSourceBase(Of TBase)
    Implements IMetaDataSource

    Public Overridable Function GetMetaData() As API.Types.MetaData.MetaDataDefinition Implements API.Types.Interfaces.IMetaDataSource.GetMetaData
        Return DTOUtils.GetDTOInformation(GetType(TBase))
    End Function
End Class
