' Looks up a Sage SOPOrder by the value in a named column for the external-id lookup base class,
' and reports "SOPOrderExternalIDColumn" as its key name.
Namespace Prilelia.Sage200.SalesOrder.Server.Validation.Order

    Public Class SalesOrderByExternalId
		Inherits Finance.Server.ItemByExternalId(Of Sage.Accounting.SOP.SOPOrder)

		Private Shared _instance As SalesOrderByExternalId
		Private Shared ReadOnly _instanceLock As New Object()


		Public Overrides ReadOnly Property KeyName() As String
			Get
				Return "SOPOrderExternalIDColumn"
			End Get
		End Property

		''' <summary>
		''' Returns the first order whose column equals the given value.
		''' </summary>
		Public Overrides Function Find(columnName As String, value As String) As Sage.Accounting.SOP.SOPOrder
			Dim SOPOr As New Sage.Accounting.SOP.SOPOrders
			SOPOr.Query.Filters.Add(New Sage.ObjectStore.Filter(columnName, value))
			SOPOr.Find()
			Return SOPOr.First
		End Function

		''' <summary>
		''' The lock ensures only one instance is built, and validationRequire is applied only on
		''' that first call and ignored on every later call.
		''' </summary>
		Shared ReadOnly Property GetInstance(validationRequire As Boolean) As SalesOrderByExternalId
			Get
				SyncLock _instanceLock
					If _instance Is Nothing Then
						_instance = New SalesOrderByExternalId()
						_instance.ValidationRequire = validationRequire

					End If

					Return _instance
				End SyncLock
			End Get
		End Property
	End Class

End Namespace
