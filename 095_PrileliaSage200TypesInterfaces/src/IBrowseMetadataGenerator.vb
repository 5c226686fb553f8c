Imports Prilelia.DTO.Base.MetaData

Namespace Global.Prilelia.Sage200.Types

    ''' <summary>
    ''' Builds browse column metadata from the fields of a Sage object.
    ''' </summary>
    Public Interface IBrowseMetadataGenerator

        Function GetMetadata(metadata As Object, mandatoryFields As IEnumerable(Of String), allowFilterOnMandatory As Boolean) As IEnumerable(Of BrowseMetadata)

    End Interface
End Namespace
