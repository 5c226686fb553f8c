''' <summary>
''' Decides whether to use a transaction scope, either overall or for the given companies.
''' </summary>
Public Interface ITransactionManagerFinder
	Function UseTransactionScope(companies As IList(Of String)) As Boolean
	Function UseTransactionScope() As Boolean
End Interface
