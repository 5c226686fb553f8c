Imports System.Data
Imports Prilelia.API.Framework.Data
Imports Xunit

Namespace APIFramework

    Public Class NullMappingDataReaderTests

        <Fact>
        Public Sub ANullColumnOfAnotherTypeReadByItemIsNotAValue()
            Dim table As New DataTable()
            table.Columns.Add("credit_limit", GetType(Decimal))
            table.Rows.Add(DBNull.Value)
            ' Wraps the reader of a one-row table whose only value is DBNull.
            Dim reader As New NullMappingDataReader() With {.WrappedReader = table.CreateDataReader()}
            Assert.True(reader.Read())

            ' A DBNull read through Item comes back as Nothing, even in a Decimal column.
            Assert.Null(reader.Item("credit_limit"))
            ' LastFieldNotNull reports whether the last field read held a value, here False.
            Assert.False(reader.LastFieldNotNull)
        End Sub

    End Class
End Namespace
