' Points the generic notes base at the customer notes table slctxtm, with statement_pos as its
' field, so customer notes reuse the NotesBaseDAO logic.
Imports Prilelia.IxleVo.Finance.Common.DAO

Namespace Data.SL
    Public Class CustomerNotesDAO
        Inherits NotesBaseDAO
        Implements ICustomerNotesDAO

        Public Overrides ReadOnly Property TableName As String
            Get
                Return FullTableName("slctxtm")
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName As String
            Get
                Return "statement_pos"
            End Get
        End Property


    End Class
End Namespace
