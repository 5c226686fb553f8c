' Points the shared notes logic of NotesBaseDAO at the supplier notes table "plstxtm". Unlike the
' contacts DAO, its FieldName returns the literal "unused" rather than a column name.
Imports Prilelia.IxleVo.Finance.Common.DAO

Namespace Data.PL

#Region "DAOs"

    Public Class SupplierNotesDAO
        Inherits NotesBaseDAO
        Implements ISupplierNotesDAO

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property TableName() As String
            Get
                Return FullTableName("plstxtm")
            End Get
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return "unused"
            End Get
        End Property

    End Class

#End Region

End Namespace
