' Declares the tax settlement credit note contract on top of ILedgerAllocationAPIBase. It has two
' overloads for reading outstanding items.
Imports Prilelia.DTO.Base.Attributes
Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote

Namespace SalesLedger.TaxSettlementCreditNote

    Public Interface ITaxSettlementCreditNoteAPI
        Inherits ILedgerAllocationAPIBase

        ''' <summary>
        ''' The parameter is named suppliers and takes a list of codes together with a numeric
        ''' tolerance; this overload returns a list of settlement DTOs.
        ''' </summary>
        <OperationContract()>
        <CompanyPermissionRequired()>
        Function GetOutStandingItems(suppliers As List(Of String), tolerance As Double) As List(Of TaxSettlementAccountDTO)

        ''' <summary>
        ''' This overload takes browse arguments and returns one settlement DTO.
        ''' </summary>
        <OperationContract()>
        <CompanyPermissionRequired()>
        Function GetOutStandingItems(ByVal dataArgs As BrowseGetDataArgs) As TaxSettlementAccountDTO

    End Interface

End Namespace
