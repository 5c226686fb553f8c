Imports Prilelia.IxleVo.Finance.Common
Imports Spring.Transaction.Interceptor

''' <summary>
''' Adds a variant that takes the next batch number inside a Spring transaction.
''' </summary>
Public Interface INextPLInvoiceBatchNumber
	Inherits INextBatchNumber
	''' <summary>
	''' Gets the next number.
	''' </summary>
	<Transaction()>
	Function NextNumberInTransaction() As String

End Interface
