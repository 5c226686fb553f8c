' Declares the nominal ledger journal service contract, which extends ILedgerAPI. It reads posted,
' unposted and held journals, either as browse lists or as full NLJournalDTO details, and supplies
' the code lists for posting options and journal types. Every member requires company permission.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Server.Types.NominalLedger

Namespace NominalLedger

    ''' <summary>
    ''' ServiceKnownType lets the serializer accept NLJournalBaseDTO wherever a declared type is one
    ''' of its base types.
    ''' </summary>
    <ServiceContract(Namespace:="http://www.erpvendor.example/IxleVo")>
    <ServiceKnownType(GetType(NLJournalBaseDTO))>
    Public Interface INLJournalAPI
        Inherits ILedgerAPI

        <CompanyPermissionRequired>
        Function GetPostedJournals(dataArgs As BrowseGetDataArgs) As List(Of JournalBrowseDTO)

        ''' <summary>
        ''' A posted journal is found by its instrument number, while an unposted one is found by
        ''' its narrative.
        ''' </summary>
        <CompanyPermissionRequired>
        Function GetPostedJournal(instrumentNumber As String) As NLJournalDTO

        <CompanyPermissionRequired>
        Function GetPostedJournalsDetails(dataArgs As BrowseGetDataArgs) As List(Of NLJournalDTO)

        <CompanyPermissionRequired>
        Function GetUnPostedJournals(dataArgs As BrowseGetDataArgs) As List(Of JournalBrowseDTO)

        <CompanyPermissionRequired>
        Function GetUnpostedJournal(narrative As String) As NLJournalDTO

        <CompanyPermissionRequired>
        Function GetHeldJournalsDetail(dataArgs As BrowseGetDataArgs) As List(Of NLJournalDTO)

        <CompanyPermissionRequired>
        Function GetPostingOptions() As List(Of CodeAndNameDTO)

        <CompanyPermissionRequired>
        Function GetJournalTypes() As List(Of CodeAndNameDTO)

    End Interface

End Namespace
