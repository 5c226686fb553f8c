' Supplies a metadata definition, and the attribute marks that call as needing company permission.
Imports Prilelia.DTO.Base.Attributes

Namespace Interfaces
Public Interface IMetaDataSource

    <CompanyPermissionRequired>
    Function GetMetaData() As MetaData.MetaDataDefinition

End Interface
End Namespace
