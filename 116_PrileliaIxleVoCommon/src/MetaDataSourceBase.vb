' Supplies the metadata for DTO type T. The metadata is built from T's attributes by a builder
' that caches it, and is then adjusted for the version read from SageConfig. The last version seen
' is kept so that a change of version empties the builder's cache before the metadata is read
' again.
Imports Prilelia.API.Types.Attributes
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.API.Types.Types
Imports Prilelia.DTO.Base.Core
Imports Prilelia.API.Types.MetaData
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Common.Types.Interfaces

<CompanyPermissionRequired>
Public MustInherit Class MetaDataSourceBase(Of T As IEditableBusinessObject)
    Implements IMetaDataSource

    Private _attributeBasedMetadataBuilder As New AttributeBasedMetadataBuilder()
    Public Property SageConfig() As ISageConfiguration

    ''' <summary>
    ''' Holds the version seen on the previous call; it starts at 0, so the first call with any
    ''' other version clears the builder cache.
    ''' </summary>
    Private Property _keepSage500Version As Int32 = 0
    Public Function GetMetaData() As Prilelia.API.Types.MetaData.MetaDataDefinition Implements IMetaDataSource.GetMetaData
        Dim sageVersion As Integer = SageConfig.Sage500Version
        ' A version change drops the cached metadata so that it is rebuilt before the adjustments
        ' below apply.
        If sageVersion <> _keepSage500Version Then
            _attributeBasedMetadataBuilder.ClearCache()
        End If
        Dim dtoMetadata As MetaDataDefinition = _attributeBasedMetadataBuilder.GetDTOInformation(GetType(T))
        _keepSage500Version = sageVersion
        'Ad hoc changes to DTO metadata for specific Sage versions
        If sageVersion >= 8 Then '500 2018
            'Change any address fields to up to 64 chars
            For Each addressField In dtoMetadata.Where(Function(metadata) metadata.Name.StartsWith("Address"))
                ' At version 8 or above, every field whose name starts with Address, such as
                ' Address1, gets a data length of 64.
                addressField.DataLength = 64
            Next
        End If
        dtoMetadata.DebugMe()
        Return dtoMetadata
    End Function
End Class
