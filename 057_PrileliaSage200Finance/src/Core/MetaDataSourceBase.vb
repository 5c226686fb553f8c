' Builds and caches the metadata definition for DTO type T, optionally merging in custom fields
' supplied through CustomFieldsSupport. GetMetaData reads T's descriptor once. When custom-field
' support is set, it copies the descriptor's transaction groups and fields into a combined
' definition, appends the custom fields, and stores the result in _metaDataList. Later calls
' return the cached definition, so CustomFieldsSupport must be assigned before the first call for
' custom fields to appear.
Imports Prilelia.API
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Framework.MetaData
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Server.Types.Interfaces

Namespace Core

    Public MustInherit Class MetaDataSourceBase(Of T As ExtendedMainBusinessDTO)
        Implements IMetaDataSource

#Region "Constructors"

        Protected Sub New()
        End Sub

#End Region

#Region "Properties"

        Public Property CustomFieldsSupport As ICustomFieldsSupport

#End Region

#Region "Member Data"

        ''' <summary>
        ''' Stays Nothing until the first GetMetaData call fills it, and is never rebuilt
        ''' afterwards.
        ''' </summary>
        Private _metaDataList As API.Types.MetaData.MetaDataDefinition

#End Region

#Region "Methods"

        Public Overridable Function GetMetaData() As API.Types.MetaData.MetaDataDefinition Implements IMetaDataSource.GetMetaData

            If _metaDataList Is Nothing Then

                Dim dtoDescriptor = DTOUtils.GetDTOInformation(GetType(T))

                If CustomFieldsSupport IsNot Nothing Then
                    Dim combinedMetaDataDefinition = New Sage200.Types.CombinedMetaDataDefinition()

                    For Each entity As API.Types.MetaData.GroupMetaData In dtoDescriptor.TransactionGroups
                        combinedMetaDataDefinition.TransactionGroups.Add(entity)
                    Next

                    For Each field As API.Types.MetaData.MetaDataField In dtoDescriptor
                        combinedMetaDataDefinition.Add(field)
                    Next
                    Dim customFields = CustomFieldsSupport.GetCustomFields()
                    ' A null list from GetCustomFields is skipped, leaving the combined definition
                    ' with only the DTO's own fields.
                    If customFields IsNot Nothing Then
                        combinedMetaDataDefinition.CustomFields.AddRange(customFields)
                    End If
                    ' Runs over the combined CustomFields list after the AddRange, so it converts
                    ' exactly the fields just added. A blank Description falls back to the Name,
                    ' and each generated field is editable and mandatory only when IsRequired.
                    For Each customField As CustomFieldDTO In combinedMetaDataDefinition.CustomFields
                        combinedMetaDataDefinition.Add(New API.Types.MetaData.MetaDataField() With {
                                            .KeyRoot = customField.DTOType, .DataLength = CShort(customField.Length),
                                            .PropertyType = CType(customField.DataType, API.Types.MetaData.PropertyType),
                                            .Description = If(String.IsNullOrWhiteSpace(customField.Description), customField.Name, customField.Description),
                                            .Name = customField.Name, .IsReadonly = False, .IsMandatory = customField.IsRequired})
                    Next

                    dtoDescriptor = combinedMetaDataDefinition
                End If

                _metaDataList = dtoDescriptor
            End If

            Return _metaDataList

        End Function

#End Region

    End Class

End Namespace
