' Points the shared contact slot logic at the sales ledger table slcontm, keyed by its customer
' column.
Namespace Data.SL
    Public Class SLContDAO
        Inherits DAO.ContactsBaseDAO
        Implements ISLContDAO


        Public Overrides ReadOnly Property TableName As String
            Get
                Return MyBase.FullTableName("slcontm")
            End Get
        End Property
        Public Overrides ReadOnly Property FieldName As String
            Get
                Return "customer"
            End Get
        End Property

    End Class

End Namespace
