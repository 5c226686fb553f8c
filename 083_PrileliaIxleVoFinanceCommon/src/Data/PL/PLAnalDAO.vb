' Reads and writes the analysis rows of the PL module's planalm table, one row per supplier,
' invoice and line. Insert replaces a row by deleting any row with the same three keys and then
' inserting trimmed values. Delete removes all lines of one supplier invoice. GetData returns
' those lines as DTOs through BuildDTO. Each method builds parameterised SQL with the inherited
' parameter builder and AdoTemplate against the table name from FullTableName, and database errors
' reach the caller unchanged.
Imports Prilelia.API.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types
Imports System.Data.SqlClient
Imports Spring.Data.Core
Imports Spring.Data.Common

Namespace Data.PL
    ''' <summary>
    ''' Supplier Analysis DAO
    ''' </summary>
    Public Class PLAnalDAO
		Inherits SageBaseDAO
		Implements IPLAnalDAO

#Region " Constructors "
		''' <summary>
		''' base protected constructor, we need to go through the factory method
		''' </summary>
		''' <remarks></remarks>
		Protected Sub New()
			' Passes the PL module to the base DAO. Every method below relies on its inherited
			' FullTableName, AdoTemplate and CreateDbParametersBuilder.
			MyBase.New(SageModules.PL)
		End Sub ' New
#End Region

#Region " Methods "

		''' <summary>
		''' Insert a supplier analysis record into the database
		''' </summary>
		''' <returns>true if successful; otherwise false</returns>
		''' <remarks></remarks>
        Public Function Insert(plAnal As PlAnalDTO) As Boolean Implements IPLAnalDAO.Insert
            Try
                ' Deleting any row with the same supplier, invoice and line first makes Insert act
                ' as a replace. Calling it twice for one line therefore leaves one row, not a
                ' duplicate.
                Dim deleteQuery As String = "delete from " & Me.FullTableName("planalm") & " where supplier = @supplier and invoice= @invoice and line = @line"

                Dim deleteBuilder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
                With deleteBuilder
                    ' Null keys become empty strings, so each delete parameter has a value. A null
                    ' key then matches only rows stored with an empty key.
                    .Create().Name("supplier").Type(System.Data.DbType.String).Value(If(plAnal.Supplier, ""))
                    .Create().Name("invoice").Type(System.Data.DbType.String).Value(If(plAnal.Invoice, ""))
                    .Create().Name("line").Type(System.Data.DbType.String).Value(If(plAnal.Line, ""))
                End With

                Me.AdoTemplate.ExecuteNonQuery(System.Data.CommandType.Text, deleteQuery, deleteBuilder.GetParameters())

                ' The insert uses its own builder because its parameter set differs from the
                ' delete's. Parameters are declared here with sizes and given values below.
                Dim builder As IDbParametersBuilder = Me.CreateDbParametersBuilder()

                With builder.Create()
                    .Name("analysis1").Type(System.Data.DbType.String).Size(10)
                End With
                With builder.Create()
                    .Name("analysis2").Type(System.Data.DbType.String).Size(10)
                End With
                With builder.Create()
                    .Name("analysis3").Type(System.Data.DbType.String).Size(10)
                End With
                With builder.Create()
                    .Name("invoice").Type(System.Data.DbType.String).Size(10)
                End With
                With builder.Create()
                    .Name("line").Type(System.Data.DbType.String).Size(4)
                End With
                With builder.Create()
                    .Name("supplier").Type(System.Data.DbType.String).Size(10)
                End With
                ' The collection is indexed with the @ prefix that the SQL placeholders use, even
                ' though the names were created without it.
                Dim parms As IDbParameters = builder.GetParameters()


                ' A null analysis code is stored as an empty string, and trailing spaces are
                ' dropped. For example, "ABC   " becomes "ABC" and Nothing becomes "".
                If plAnal.Analysis1 IsNot Nothing Then
                    parms.Item("@analysis1").Value = plAnal.Analysis1.TrimEnd()
                Else
                    parms.Item("@analysis1").Value = ""
                End If
                If plAnal.Analysis2 IsNot Nothing Then
                    parms.Item("@analysis2").Value = plAnal.Analysis2.TrimEnd()
                Else
                    parms.Item("@analysis2").Value = ""
                End If
                If plAnal.Analysis3 IsNot Nothing Then
                    parms.Item("@analysis3").Value = plAnal.Analysis3.TrimEnd()
                Else
                    parms.Item("@analysis3").Value = ""
                End If

                ' Key values keep leading spaces but lose trailing ones. For example, "  S01  " is
                ' stored as "  S01".
                parms.Item("@invoice").Value = plAnal.Invoice.TrimEnd()
                parms.Item("@line").Value = plAnal.Line.TrimEnd()
                parms.Item("@supplier").Value = plAnal.Supplier.TrimEnd()

                Dim ltc As String = "INSERT INTO " & Me.FullTableName("planalm") & "(analysis1,analysis2,analysis3,invoice,line,supplier) VALUES (@analysis1,@analysis2,@analysis3,@invoice,@line,@supplier)"
                Me.AdoTemplate.ExecuteNonQuery(System.Data.CommandType.Text, ltc, parms)
                ' Returns True once both statements complete. Any failure surfaces as an exception
                ' rather than as False.
                Return True

            Catch ex As Exception
                Throw
            End Try
        End Function ' Insert

		''' <summary>
		''' Delete a supplier analysis record
		''' </summary>
		''' <param name="supplier">The supplier code</param>
		''' <param name="invoice">The invoice code</param>
		''' <returns>boolean value indicating whether the record was deleted or not</returns>
		''' <remarks></remarks>
        Public Function Delete(supplier As String, invoice As String) As Boolean Implements IPLAnalDAO.Delete
            Try
                Dim builder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
                With builder
                    .Create().Name("supplier").Type(System.Data.DbType.String).Value(If(supplier, ""))
                    .Create().Name("invoice").Type(System.Data.DbType.String).Value(If(invoice, ""))
                End With

                ' Removes every analysis line of the invoice, not one line, because line is not
                ' part of the filter.
                Dim ltc As String = "delete from " & Me.FullTableName("planalm") & " where supplier = @supplier and invoice= @invoice"
                ' The affected-row count is converted to Boolean. Zero rows gives False, and any
                ' other count, such as 3, gives True.
                Return Me.AdoTemplate.ExecuteNonQuery(System.Data.CommandType.Text, ltc, builder.GetParameters())
            Catch ex As Exception
                Throw
            End Try
		End Function ' Delete

		''' <summary>
		''' Get the data from the planalm table
		''' </summary>
		''' <param name="supplier">Specify the supplier</param>
		''' <param name="invoice">The invoice code</param>
		''' <remarks></remarks>
        Public Function GetData(supplier As String, invoice As String) As List(Of PlAnalDTO) Implements IPLAnalDAO.GetData
            ' An invoice with no stored lines yields an empty list, never Nothing.
            Dim lRet As New List(Of PlAnalDTO)
            Dim dto As New PlAnalDTO
            Dim builder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
            With builder
                .Create().Name("supplier").Type(System.Data.DbType.String).Value(If(supplier, ""))
                .Create().Name("invoice").Type(System.Data.DbType.String).Value(If(invoice, ""))
            End With
            ' Only line and the three analysis codes are selected, so the DTOs built below carry
            ' no supplier or invoice.
            Dim ltc As String = "select line, analysis1, analysis2, analysis3 from " & Me.FullTableName("planalm") & " where supplier = @supplier and invoice = @invoice"
            Dim ds As DataSet = Me.AdoTemplate.DataSetCreateWithParams(System.Data.CommandType.Text, ltc, builder.GetParameters())
            If (ds.Tables(0).Rows.Count > 0) Then
                For Each row As DataRow In ds.Tables(0).Rows
                    lRet.Add(BuildDTO(row))
                Next
            End If
            Return lRet

        End Function ' GetData

#End Region

#Region " Private Methods "

		''' <summary>
		''' Build the DTO from the database record
		''' </summary>
        ''' <param name="row">the DataRow object</param>
		''' <returns>the populated planalm DTO object</returns>
		''' <remarks></remarks>
        Private Function BuildDTO(row As DataRow) As PlAnalDTO
			' Maps the four selected columns by name. A column added to the select in GetData
			' needs a matching assignment here to reach the DTO.
			Return New PlAnalDTO With { _
				.Line = CType(row.Item("line"), String), _
				.Analysis1 = CType(row.Item("analysis1"), String), _
                .Analysis2 = CType(row.Item("analysis2"), String), _
                .Analysis3 = CType(row.Item("analysis3"), String)
			}
		End Function ' BuildDTO

#End Region

    End Class ' PLAnalDAO

End Namespace ' Prilelia.IxleVo.Finance.Common.Data.PL
