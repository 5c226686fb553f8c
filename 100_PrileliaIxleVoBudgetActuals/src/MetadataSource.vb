' Merges attribute-based metadata from three DTO types into one definition. The budget-actuals
' base description is the target. The download-parameter fields are appended to it, then the
' posting-transaction complex properties and fields.
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals

Public Class MetadataSource : Implements IMetaDataSource
    Public Function GetMetaData() As MetaDataDefinition Implements IMetaDataSource.GetMetaData
        Dim definition = New AttributeBasedMetadataBuilder
        Dim budgetDto = definition.GetDTOInformation(GetType(BudgetActualBaseDTO))

        'add in the download params 
        For Each item In definition.GetDTOInformation(GetType(BudgetActualsDownloadParams))
            budgetDto.Add(item)
        Next

        Dim transactionDTO = definition.GetDTOInformation(GetType(PostingTransactionDTO))

        ' Complex properties are held in a separate collection, so they are copied apart from the
        ' plain fields below.
        For Each item In transactionDTO.ComplexProperties
            budgetDto.ComplexProperties.Add(item)
        Next
        For Each item In transactionDTO
            budgetDto.Add(item)
        Next


        Return budgetDto
    End Function

End Class
