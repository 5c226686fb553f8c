Imports System.Runtime.Serialization
Imports Prilelia.API.Types.MetaData
Imports Prilelia.Sage200.Server.Types

Namespace Global.Prilelia.Sage200.Types

    ''' <summary>
    ''' A DTO's metadata together with the custom fields of its Sage object, which the metadata
    ''' sources add after the DTO's own fields.
    ''' </summary>
    <DataContract([Namespace]:="http://www.contracts.example")>
    Public Class CombinedMetaDataDefinition
        Inherits MetaDataDefinition

        <DataMember()>
        Public Property CustomFields As New List(Of CustomFieldDTO)

    End Class
End Namespace
