' Reads, inserts and deletes rows of the nlanalm table. Each row is keyed by journal, page and
' line and carries three analysis codes. Pages are stored as text: Insert writes the DTO page
' minus one as "/" plus at least three digits, or as empty, and GetData strips the slash, parses
' the number and adds one, so a round trip returns the same page. GetData and DeleteJournal embed
' quoted literals in the SQL. Insert uses positional parameters that CreateParameters defines, the
' base class converts and SetParameters fills.
Imports Prilelia.IxleVo.Finance.Types

#Region " Imports "

Imports Spring.Data
Imports Spring.Data.Common
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.API.Framework.QueryBuilder
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Data

#End Region

Namespace Data.GL

' Purpose: Class for managing SQL queries for NLanal table
'

    Public Class NLAnalDAO : Inherits SageBaseDAO : Implements INLAnalDAO

#Region " Methods "

        ''' <summary>
        ''' Protected constructor that fixes the module to the nominal ledger; it can be called only
        ''' from derived classes or through reflection.
        ''' </summary>
        Protected Sub New()
            MyBase.New(Prilelia.IxleVo.Common.Types.SageModules.NominalLedger)
        End Sub

        Public Function GetData(ByVal journal As String, ByVal pageNo As String, ByVal lineNo As String) As NLAnalDTO Implements INLAnalDAO.GetData

            Try
                Dim myDTO As New NLAnalDTO
                ' Each Nothing argument becomes an empty string and each single quote is doubled
                ' before the values are embedded. All three values are compared as text.
                Dim sql As String = "select * from " _
                                    & FullTableName("nlanalm") & " where journal = '" _
                                    & If(journal, String.Empty).Replace("'", "''") & "' and page_no = '" _
                                    & If(pageNo, String.Empty).Replace("'", "''") & "' and line = '" _
                                    & If(lineNo, String.Empty).Replace("'", "''") & "'"

                Dim res As DataSet = MyBase.GetData(sql)

                ' Only the first matching row is used. If no row matches, a DTO with default
                ' values is returned.
                If (res.Tables("GetNLAnal").Rows.Count > 0) Then
                    With res.Tables("GetNLAnal").Rows
                        myDTO.Journal = .Item(0).Item("journal").ToString()
                        ' Line is stored padded by SetParameters, for example "   7", and CType
                        ' converts that text back to 7.
                        myDTO.Line = CType(.Item(0).Item("line"), Integer)
                        ' add 1 to cope with db format
                        myDTO.PageNo = CInt(Val(.Item(0).Item("page_no").ToString().Trim().TrimStart("/"c))) + 1
                        myDTO.Code1 = .Item(0).Item("analysis1").ToString()
                        myDTO.Code2 = .Item(0).Item("analysis2").ToString()
                        myDTO.Code3 = .Item(0).Item("analysis3").ToString()
                    End With
                End If
                ' The Catch block rethrows unchanged, so any exception reaches the caller as it
                ' was raised.
                Return myDTO
            Catch ex As Exception
                Throw
            End Try

        End Function

    #Region " Insert Methods "

        ''' <summary>
        ''' Converts a zero-based page to its stored text: 4 becomes "/004", and 0 or a negative
        ''' number becomes an empty string. Numbers above 999 simply get more digits, so 1234
        ''' becomes "/1234".
        ''' </summary>
        Private ReadOnly Property NLAnalStringPageno(ByVal pageNo As Integer) As String
            Get
                If pageNo > 0 Then
                    Return "/" & Format(pageNo, "000")
                Else
                    Return ""
                End If
            End Get
        End Property

        Public Sub Insert(ByVal nlAnal As NLAnalDTO) Implements INLAnalDAO.Insert
            Dim theseParams As IDbParameters = CreateParameters()
            ' The SQL text is converted against the parameter set before values are assigned. The
            ' placeholders are positional, so the parameter order matters.
            Dim theSQL As String = MyBase.ConvertParameterString(InsertSQL, theseParams)
            SetParameters(theseParams, nlAnal)
            ' ExecuteScalar runs the INSERT, and its return value is discarded.
            MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, theSQL, theseParams)

        End Sub

        Private Function InsertSQL() As String
            Return "INSERT INTO " _
                   & FullTableName("nlanalm") & " ( analysis1,analysis2,analysis3,journal,line,page_no) VALUES ( ?,?,?,?,?,?)"
        End Function

        ''' <summary>
        ''' Parameters must be created in the same order as the columns in InsertSQL, because each ?
        ''' is matched by position.
        ''' </summary>
        Private Function CreateParameters() As IDbParameters
            Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()

            'Columns and there positions
            builder.Create.Name("analysis1").Type(DbType.String).Size(10)
            builder.Create.Name("analysis2").Type(DbType.String).Size(10)
            builder.Create.Name("analysis3").Type(DbType.String).Size(10)
            builder.Create.Name("journal").Type(DbType.String).Size(10)
            builder.Create.Name("line").Type(DbType.String).Size(4)
            builder.Create.Name("page_no").Type(DbType.String).Size(10)

            Return builder.GetParameters
        End Function

        Private Sub SetParameters(ByVal params As IDbParameters, ByVal nlAnal As NLAnalDTO)
            params("@journal").Value = nlAnal.Journal
            ' Example: DTO page 5 is passed as 4 and stored as "/004". DTO page 1 is stored as an
            ' empty string.
            params("@page_no").Value = NLAnalStringPageno(nlAnal.PageNo - 1) ' Subtract 1 to be consistent with NumFactory.
            ' Pads the line to the declared width of 4, so 7 becomes "   7". This is the form
            ' GetData converts back.
            params("@line").Value = nlAnal.Line.ToString.PadLeft(4)
            params("@analysis1").Value = nlAnal.Code1
            params("@analysis2").Value = nlAnal.Code2
            params("@analysis3").Value = nlAnal.Code3
        End Sub

        Public Sub DeleteJournal(ByVal Journal As String) Implements INLAnalDAO.DeleteJournal
            ' Removes every analysis row of the journal across all pages and lines, using the same
            ' quoting as GetData.
            Dim sql As String = " Delete from " & FullTableName("nlanalm") & " where journal='" & If(Journal, String.Empty).Replace("'", "''") & "'"
            MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, sql)
        End Sub
#End Region

#End Region

    End Class


End Namespace
