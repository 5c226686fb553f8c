Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.PL.Creditors
Imports Prilelia.IxleVo.Finance.Types.SL.Debtors

''' <summary>
''' Outstanding sales ledger items (slitemm) of the customers in the account range, with their
''' allocations (slallocm) and disputes (sldispm).
''' </summary>
Public Class DebtorsDAO
  Inherits BaseDAO(Of AgedDebtorsDTO, AgedDebtorsList, AgedDebtorsBaseDTO)

  ''' <summary>
  ''' The module is fixed here. Everything else ledger-specific comes from the overrides below.
  ''' </summary>
  Public Sub New()
    MyBase.New(SageModules.SalesLedger)
  End Sub

  ''' <summary>
  ''' The allocations table. The three properties after it name the accounts, items and disputes
  ''' tables, each resolved through FullTableName.
  ''' </summary>
  Protected Overrides ReadOnly Property TableName As String
    Get
      Return FullTableName("slallocm")
    End Get
  End Property

  Protected Overrides ReadOnly Property AccountTable As String
    Get
      Return FullTableName("slcustm")
    End Get
  End Property

  Protected Overrides ReadOnly Property ItemTable As String
    Get
      Return FullTableName("slitemm")
    End Get
  End Property

  Protected Overrides ReadOnly Property DisputeTable As String
    Get
      Return FullTableName("sldispm")
    End Get
  End Property

  ''' <summary>
  ''' Only these two column names differ from CreditorsDAO ("supplier", "item"). The rest of the
  ''' statement comes from AccountInvoicesSql.
  ''' </summary>
  Protected Overrides Function SqlForAccountInvoices(parameters As AgedDebtorsParameters) As String
    Return AccountInvoicesSql("customer", "item_no", parameters)
  End Function

  ''' <summary>
  ''' The account range supplies the query parameters. UseInvoiceDate is handed to the mapper, which
  ''' picks the date each item is aged from.
  ''' </summary>
  Protected Overrides Function GetAccountInvoices(parameters As AgedDebtorsParameters) As IEnumerable(Of AgedDebtorsDTO)
    Return AdoTemplate.QueryWithRowMapper(CommandType.Text, SqlForAccountInvoices(parameters), New DebtorsMapper(parameters.UseInvoiceDate), AccountRange(parameters))
  End Function

  Protected Overrides Function GetAllocatedAgainstCash(account As String, itemNumber As String, allocatedDateBefore As Date) As Double
    Return InternalGetAllocatedAgainstCash(account, itemNumber, allocatedDateBefore)
  End Function

  ''' <summary>
  ''' Invoice allocations and invoice journal allocations are added. For example, 100 allocated by
  ''' invoice plus 20 by journal gives 120.
  ''' </summary>
  Protected Overrides Function GetAllocatedAgainstInvoice(account As String, itemNumber As String, allocatedDateBefore As Date) As Double
    Return InternalGetAllocatedAgainstInvoice(account, itemNumber, allocatedDateBefore) + InternalGetAllocatedAgainstInvoiceJournal(account, itemNumber, allocatedDateBefore)
  End Function

  Protected Overrides Function AllocationDateCondition() As String
    Return "allocation_date > @allocatedDate"
  End Function
End Class

''' <summary>
''' Outstanding purchase ledger items (plitemm) of the suppliers in the account range, with their
''' allocations (plallocm) and disputes (pldispm).
''' </summary>
Public Class CreditorsDAO
  Inherits BaseDAO(Of AgedCreditorsDTO, AgedCreditorsList, AgedCreditorsBaseDTO)

  ''' <summary>
  ''' Same shape as DebtorsDAO, but over the purchase ledger module and its pl tables.
  ''' </summary>
  Public Sub New()
    MyBase.New(SageModules.PL)
  End Sub

  Protected Overrides ReadOnly Property TableName As String
    Get
      Return FullTableName("plallocm")
    End Get
  End Property

  Protected Overrides ReadOnly Property AccountTable As String
    Get
      Return FullTableName("plsuppm")
    End Get
  End Property

  Protected Overrides ReadOnly Property ItemTable As String
    Get
      Return FullTableName("plitemm")
    End Get
  End Property

  Protected Overrides ReadOnly Property DisputeTable As String
    Get
      Return FullTableName("pldispm")
    End Get
  End Property

  ''' <summary>
  ''' The supplier account column and "item" replace the customer and "item_no" of the sales ledger.
  ''' </summary>
  Protected Overrides Function SqlForAccountInvoices(parameters As AgedDebtorsParameters) As String
    Return AccountInvoicesSql("supplier", "item", parameters)
  End Function

  Protected Overrides Function GetAccountInvoices(parameters As AgedDebtorsParameters) As IEnumerable(Of AgedCreditorsDTO)
    ' Rows map through CreditorsMapper with the same UseInvoiceDate choice and account range
    ' parameters as the debtors query.
    Return AdoTemplate.QueryWithRowMapper(CommandType.Text, SqlForAccountInvoices(parameters), New CreditorsMapper(parameters.UseInvoiceDate), AccountRange(parameters))
  End Function

  Protected Overrides Function GetAllocatedAgainstCash(account As String, itemNumber As String, allocatedDateBefore As Date) As Double
    Return InternalGetAllocatedAgainstCash(account, itemNumber, allocatedDateBefore)
  End Function

  ''' <summary>
  ''' Sums the two invoice sources, exactly as DebtorsDAO does.
  ''' </summary>
  Protected Overrides Function GetAllocatedAgainstInvoice(account As String, itemNumber As String, allocatedDateBefore As Date) As Double
    Return InternalGetAllocatedAgainstInvoice(account, itemNumber, allocatedDateBefore) + InternalGetAllocatedAgainstInvoiceJournal(account, itemNumber, allocatedDateBefore)
  End Function

  Protected Overrides Function AllocationDateCondition() As String
    Return "allocation_date > @allocatedDate"
  End Function
End Class
