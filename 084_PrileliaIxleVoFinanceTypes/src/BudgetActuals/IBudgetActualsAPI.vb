' WCF contract for budget-versus-actuals work that combines the business API with the NL journals
' API. It adds download, transaction and metadata operations, and registers BudgetActualsDTO and
' WarningMessageDTO as known types for the serializer.
Imports System.ServiceModel
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace BudgetActuals
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
<ServiceKnownType(GetType(BudgetActualsDTO))>
<ServiceKnownType(GetType(WarningMessageDTO))>
Public Interface IBudgetActualsAPI
    Inherits IBusinessAPI
    Inherits INLJournalsAPI

    ''' <summary>
    ''' Downloads using the parameter set alone; DownloadPostingCodesFromList takes the same
    ''' parameters plus an explicit list of codes.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    Function DownloadBudgetActuals(params As BudgetActualsDownloadParams) As List(Of BudgetActualsDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    Function DownloadPostingCodesFromList(params As BudgetActualsDownloadParams, codes As List(Of CodeListItem)) As List(Of BudgetActualsDTO)

    ''' <summary>
    ''' Accepts several TransactionRange values in one call and returns a single flat list of
    ''' TransactionDTO.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    Function GetTransactions(ranges As List(Of TransactionRange)) As List(Of TransactionDTO)

    ''' <summary>
    ''' Returns a MetaDataDefinition rather than data rows.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    Function GetPostingMetadata() As MetaDataDefinition

End Interface
End Namespace
