' Service contract for reading nominal ledger journals. Two operations list unposted and posted
' journals as download records. Two others return one full journal for a given journal number, and
' the posted lookup also takes a transaction-group flag. The known-type attributes let the
' serializer accept the base journal and warning message types in results.
Imports Prilelia.IxleVo.Finance.Types.SL
Imports System.ServiceModel
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes

Namespace GL
    <ServiceContract(Namespace:="http://www.vendor.example/IxleVo")>
    <ServiceKnownType(GetType(NLJournalBaseDTO))>
    <ServiceKnownType(GetType(WarningMessageDTO))>
    Public Interface INLJournalsAPI
        Inherits IFinanceAPI

        <OperationContract> <CompanyPermissionRequired()>
        Function GetUnpostedJournalsNo() As IList(Of NLJournalsUnPostedDownloadDTO)

        <OperationContract> <CompanyPermissionRequired()>
        Function GetUnpostedJournals(journalNo As String) As NLJournalDTO

        <OperationContract> <CompanyPermissionRequired()>
        Function GetPostedJournal(ByVal journalNo As String, isTransactionGroup As Boolean) As NLJournalDTO

        <OperationContract> <CompanyPermissionRequired()>
        Function GetPostedJournalsNo() As IList(Of NLJournalsPostedDownloadDTO)
    End Interface


End Namespace
