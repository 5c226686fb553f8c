' Holds private helpers for the enter-cash allocation data-access class. One property fetches the
' ledger invoice data-access object from InstancesManager. The other keeps a single
' EnterCashReceiptValidator for the instance.
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
Imports Prilelia.Sage200.Server
Imports Sage.Accounting.Common
Imports Prilelia.Sage200.Finance.Server.LedgerInvoice
Imports Prilelia.Sage200.Server.Types
Imports Sage.Accounting.Common.Extensions
Imports Sage.Accounting.Exceptions.Financials
Imports Sage.Accounting.PostedBusinessContentExchange
Imports Sage.Accounting.TradeLedger
Imports Sage.Common.Data
Imports Sage.Common.DataAccess
Imports Sage.Common.Resources
Imports Sage.Accounting.Exceptions.Commercials
Imports Sage.ObjectStore

Namespace Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
   Partial Public Class TraderAllocationEnterCashSDAO
      Inherits AbstractPostingHeaderSDAO(Of TraderAllocationDTO, IPostedTradingHeader)

#Region "Private Properties"

      ''' <summary>
      ''' Resolved on every read rather than cached, so each access goes back through
      ''' InstancesManager.
      ''' </summary>
      Private ReadOnly Property LedgerInvoiceSDAO As LedgerInvoiceSDAO
         Get
            Return InstancesManager.Resolve(Of LedgerInvoiceSDAO)

         End Get
      End Property

      Private pValidator As EnterCashReceiptValidator

      ''' <summary>
      ''' Created on first read and kept in pValidator, so one EnterCashReceiptValidator is reused
      ''' for the life of this instance.
      ''' </summary>
      Private Overloads ReadOnly Property Validator As EnterCashReceiptValidator
         Get
            If pValidator Is Nothing Then
               pValidator = New EnterCashReceiptValidator
            End If
            Return pValidator
         End Get
      End Property
#End Region
   End Class
End Namespace
