' Base data access for note lines keyed by account code, stored in a table and flag column that
' subclasses supply through TableName and FieldName. Insert, update, delete and read each build
' SQL text by joining those names into the statement, then bind values as parameters and run them
' through the Spring AdoTemplate. Line numbers are written as right-aligned three-character
' strings by FormatLineNumber and parsed back to integers by the row mapper. Subclasses need to
' override both properties before any call, because with the empty defaults the statements name no
' table or flag column.
Option Explicit On

Imports System.Data
Imports Spring.Data.Common
Imports Spring.Data.Core
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.DTO
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.API.Framework

Namespace DAO


    Public MustInherit Class NotesBaseDAO

        Inherits SageBaseDAO
        Implements INotesBaseDAO

        Public Sub New()
            MyBase.new(SageModules.Finance)
        End Sub

#Region " Public Properties "
        'if inherited class does not implement these properties it will save to DB but not to table. 
        Public Overridable ReadOnly Property TableName() As String Implements INotesBaseDAO.TableName
            Get
                Return ""
            End Get
        End Property

        Public Overridable ReadOnly Property FieldName() As String Implements INotesBaseDAO.FieldName
            Get
                Return ""
            End Get
        End Property
#End Region

#Region " Public Methods "

        Public Overridable Sub InsertRow(ByVal note As NotesDTO) Implements INotesBaseDAO.InsertRow

            ' FieldName serves as both the flag column and its parameter name, so the "@" prefix
            ' lines up with the parameter created below.
            Dim stmt As String = "insert into " & TableName & " (account_code, line_number, text, " & FieldName & ")  values (@account_code, @line_number, @text, @" & FieldName & ") "

            Dim pb As IDbParametersBuilder = CreateDbParametersBuilder()
            ' Unlike Delete and UpdateRow, the account code is bound here without trimming.
            pb.Create().Name("account_code").Type(DbType.String).Size(8).Value(note.AccountCode.GetValueOrDefault())
            ' The offset is stored as text, not as a number; for example 5 becomes "  5" and 12
            ' becomes " 12".
            pb.Create().Name("line_number").Type(DbType.String).Size(3).Value(FormatLineNumber(note.ArrayOffset))
            pb.Create().Name("text").Type(DbType.String).Size(70).Value(note.NoteText.GetValueOrDefault())
            ' StatementPos is written as a single character into the subclass's flag column.
            pb.Create().Name(FieldName).Type(DbType.String).Size(1).Value(note.StatementPos.GetValueOrDefault())

            ' ExecuteScalar only runs the statement here, and its result is discarded.
            AdoTemplate.ExecuteScalar(CommandType.Text, stmt, pb.GetParameters)
        End Sub

        ''' <summary>
        ''' The "###" format drops leading zeros and the width of 3 right-aligns the result, so 7
        ''' gives "  7" and 0 gives three spaces. Values above 999 give four or more characters,
        ''' longer than the size-3 parameters.
        ''' </summary>
        Private Shared Function FormatLineNumber(ByVal lineNo As Integer) As String
            Return String.Format("{0,3:###}", lineNo)
        End Function

        ''' <summary>
        ''' Removes every note line for the account, matching on the code with trailing spaces
        ''' removed.
        ''' </summary>
        Public Overridable Sub Delete(ByVal accountCode As String) Implements INotesBaseDAO.Delete

            Dim stmt As String = "delete from " & TableName & " where account_code=@account_code"

            Dim pb As IDbParametersBuilder = CreateDbParametersBuilder()
            pb.Create().Name("account_code").Type(DbType.String).Size(8).Value(accountCode.TrimEnd())

            AdoTemplate.ExecuteScalar(CommandType.Text, stmt, pb.GetParameters)
        End Sub

        Public Overridable Sub Delete(ByVal note As NotesDTO) Implements INotesBaseDAO.Delete

            ' Removes a single line: the account code is bound as a parameter, while the note's
            ' ArrayOffset is written into the SQL text as a plain integer.
            Dim stmt As String = "delete from " & TableName & " where account_code=@account_code and line_number = " & note.ArrayOffset

            Dim pb As IDbParametersBuilder = CreateDbParametersBuilder()
            pb.Create().Name("account_code").Type(DbType.String).Size(8).Value(note.AccountCode.TrimEnd())

            AdoTemplate.ExecuteScalar(CommandType.Text, stmt, pb.GetParameters)
        End Sub

        ''' <summary>
        ''' Returns all note lines for the account, with the code trimmed on both sides before
        ''' matching.
        ''' </summary>
        Public Overridable Function GetData(ByVal accountCode As String) As IList(Of NotesDTO) Implements INotesBaseDAO.GetData
            Dim stmt As String = "select * from " & TableName & " where account_code=@account_code"

            Dim pb As IDbParametersBuilder = CreateDbParametersBuilder()
            pb.Create().Name("account_code").Type(DbType.String).Size(8).Value(Trim(accountCode))

            ' The mapper reads columns by position from "select *", so the table's first four
            ' columns need to be code, line number, text and flag, in that order.
            Return AdoTemplate.QueryWithRowMapper(Of NotesDTO)(CommandType.Text, stmt, New NotesDTORowMapper(Of NotesDTO), pb.GetParameters).ToList()
        End Function

        Private Class NotesDTORowMapper(Of T As NotesDTO)
            Implements Spring.Data.Generic.IRowMapper(Of NotesDTO)

            Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As NotesDTO Implements Spring.Data.Generic.IRowMapper(Of NotesDTO).MapRow
                ' GetString expects non-null text in each of the four columns; CInt turns a padded
                ' value such as "  5" back into 5.
                Return New NotesDTO With {.AccountCode = reader.GetString(0), .ArrayOffset = CInt(reader.GetString(1)),
                                            .NoteText = reader.GetString(2), .StatementPos = reader.GetString(3)}
            End Function
        End Class

        ''' <summary>
        ''' Changes only the text of an existing line. The line number is formatted the same way as
        ''' in InsertRow so that it matches the stored value.
        ''' </summary>
        Public Sub UpdateRow(ByVal note As NotesDTO) Implements INotesBaseDAO.UpdateRow
            Dim stmt As String = "update " & TableName & " set text=@text" &
                                    " where account_code=@account_code and line_number=@line_number"

            Dim pb As IDbParametersBuilder = CreateDbParametersBuilder()
            pb.Create().Name("text").Type(DbType.String).Size(70).Value(note.NoteText.GetValueOrDefault())
            pb.Create().Name("account_code").Type(DbType.String).Size(8).Value(note.AccountCode.TrimEnd())
            pb.Create().Name("line_number").Type(DbType.String).Size(3).Value(FormatLineNumber(note.ArrayOffset))

            AdoTemplate.ExecuteScalar(CommandType.Text, stmt, pb.GetParameters)
        End Sub

#End Region

    End Class

End Namespace
