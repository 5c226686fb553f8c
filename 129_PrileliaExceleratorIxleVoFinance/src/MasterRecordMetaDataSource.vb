Imports Prilelia.API.Types.MetaData

''' <summary>
''' The API metadata of a master sheet, which the module's objects hand to the module as its
''' MetaDataSource: the batch's fields (the company) and, a level below, the fields of its records
''' (names, lengths and mandatory fields from their DTO attributes), so that each row of the sheet
''' is read as a record of the batch. Both are read by the attribute builder the server's metadata
''' sources use, which applies the records' DTOFieldOverride attributes.
''' </summary>
Public Class MasterRecordMetaDataSource(Of TBaseDTO, TDTO)
    Implements Prilelia.API.Types.Interfaces.IMetaDataSource

    Public Function GetMetaData() As MetaDataDefinition Implements Prilelia.API.Types.Interfaces.IMetaDataSource.GetMetaData
        Dim metaData = New AttributeBasedMetadataBuilder().GetDTOInformation(GetType(TBaseDTO))
        ' The records' metadata, moved to the level below the batch.
        Dim records = New AttributeBasedMetadataBuilder().GetDTOInformation(GetType(TDTO))
        For Each field In records.ToList()
            field.TransactionLevel = 1
            metaData.Add(field)
        Next
        For Each field In records.ComplexProperties.ToList()
            field.TransactionLevel = 1
            metaData.ComplexProperties.Add(field)
        Next
        If records.ArrayMetaDataList IsNot Nothing Then
            If metaData.ArrayMetaDataList Is Nothing Then metaData.ArrayMetaDataList = New ArrayMetaDataList()
            For Each array In records.ArrayMetaDataList.ToList()
                metaData.ArrayMetaDataList.Add(array)
            Next
        End If
        metaData.TransactionGroups.Add(New GroupMetaData(1, GetType(TDTO).Name, "", GetType(TDTO)))
        Return metaData
    End Function

End Class
