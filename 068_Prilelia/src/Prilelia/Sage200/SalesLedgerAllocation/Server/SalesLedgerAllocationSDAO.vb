' Builds sales-ledger allocation data for a customer account. Each query resolves the account to a
' customer, binds it to a new SalesAllocationAdjustment, and turns its debit entries into detail
' DTOs with PopulateAllocationDetails, skipping any that come back Nothing. GetOutstandingItems
' also copies the trader names and totals the outstanding amounts, while GetAllocationDetails
' returns only the list. A shared instance and a customer DAO are each created on first use.
Option Explicit On
Imports System.Collections.Generic
Imports Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.SalesLedger
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation
Imports Sage.Accounting.SalesLedger
Imports Sage.Accounting.TradeLedger

Namespace Prilelia.Sage200.SalesLedgerAllocation.Server

    Public Class SalesLedgerAllocationSDAO
        Inherits LedgerAllocationSDAO

        ''' <summary>
        ''' Created on the first read of GetInstance and then returned to every later caller.
        ''' </summary>
        Private Shared _instance As SalesLedgerAllocationSDAO
        Private _customerSdao As ICustomerSDAO


        ''' <summary>
        ''' A caller may assign another ICustomerSDAO; if none was assigned, the first read creates
        ''' a CustomerSDAO.
        ''' </summary>
        Public Property CustomerSDAO As ICustomerSDAO
            Get
                If _customerSdao Is Nothing Then _customerSdao = New CustomerSDAO
                Return _customerSdao
            End Get
            Set(ByVal value As ICustomerSDAO)
                _customerSdao = value
            End Set
        End Property

        Public Shared ReadOnly Property GetInstance As SalesLedgerAllocationSDAO
            Get
                If _instance Is Nothing Then _instance = New SalesLedgerAllocationSDAO
                Return _instance
            End Get
        End Property

        Public Overrides Function GetOutstandingItems(ByVal account As String) As TraderAllocationBaseDTO
            Dim data As New SalesAllocationDTO
            Dim customer As Customer = MyBase.GetCustomer(account)

            Dim salesAllocationView As SalesAllocationAdjustment = SalesAllocationAdjustmentFactory.Factory.CreateNew()
            ' Trader and SalesDebitEntries are read from the view only after the customer has been
            ' assigned to it.
            salesAllocationView.Customer = customer

            data.Account = account
            data.ShortName = salesAllocationView.Trader.ShortName
            data.Name = salesAllocationView.Trader.Name

            ' Detail DTOs that PopulateAllocationDetails returns as Nothing are dropped and
            ' neither listed nor added to the balance.
            For Each allocation As SalesAllocationDetailDTO In From de As SalesAllocationEntryView In salesAllocationView.SalesDebitEntries _
                Select t1 = PopulateAllocationDetails(New SalesAllocationDetailDTO, de) _
                Where Not t1 Is Nothing

                data.AllocationDetails.Add(allocation)
                ' The balance adds up the kept entries, so outstanding amounts of 100 and 40 add
                ' 140 to the DTO's starting balance.
                data.AccountBalance += allocation.Outstanding
            Next

            Return data
        End Function

        Public Overrides Function GetTraders() As System.Collections.Generic.List(Of Finance.Server.Types.TraderForBrowseDTO)
            ' GetCustomers is called with False, and each result is cast, so an element that is
            ' not a TraderForBrowseDTO throws InvalidCastException.
            Return CustomerSDAO.GetCustomers(False).Cast(Of Finance.Server.Types.TraderForBrowseDTO).ToList
        End Function

        Public Overrides Function GetAllocationDetails(ByVal account As String) As System.Collections.Generic.List(Of AllocationDetailDTO)
            Dim arr As New List(Of AllocationDetailDTO)
            Dim customer As Customer = MyBase.GetCustomer(account)
            Dim salesAllocationView As SalesAllocationAdjustment = SalesAllocationAdjustmentFactory.Factory.CreateNew()

            salesAllocationView.Customer = customer

            ' Uses the same query as GetOutstandingItems but returns only the details, without
            ' names or a balance.
            For Each allocation As SalesAllocationDetailDTO In From de As SalesAllocationEntryView In salesAllocationView.SalesDebitEntries _
                Select t1 = PopulateAllocationDetails(New SalesAllocationDetailDTO, de) _
                Where Not t1 Is Nothing

                arr.Add(allocation)
            Next

            Return arr
        End Function

    End Class

End Namespace
