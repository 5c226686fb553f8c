Imports System.Data.Common
Imports System.Globalization
Imports System.Text

Namespace QueryBuilder
    ''' <summary>
    ''' Builds the text of one SELECT statement from its tables, columns, joins, where clauses and
    ''' order. Where clauses are ANDed; a clause's sub clauses are joined to it by their own logic
    ''' operator. A string value that starts with "@" names a parameter and is written as it is;
    ''' other strings are quoted, and a SqlLiteral is written as it is. A join's literal value is
    ''' written as a parameter, whose value Parameters holds for the command.
    ''' </summary>
    Public Class SelectQueryBuilder

        ''' <summary>
        ''' The parts of the one statement that BuildQuery writes; SelectFromTable(s) and
        ''' SelectColumns replace their list, and the Add methods append to theirs.
        ''' </summary>
        Private ReadOnly _tables As New List(Of String)
        Protected ReadOnly _selectedColumns As New List(Of String)
        Private ReadOnly _joins As New List(Of JoinClause)
        Protected ReadOnly _whereStatement As New List(Of WhereClause)
        Private ReadOnly _orderBy As New List(Of OrderByClause)
        ''' <summary>
        ''' Read only by LockHint; while no factory is set the NOLOCK hint is never written.
        ''' </summary>
        Private _factory As DbProviderFactory

        ''' <summary>
        ''' Reads the tables without taking shared locks (SQL Server's NOLOCK hint). Only a SQL
        ''' Server provider factory writes the hint.
        ''' </summary>
        Public Property AddNOLock As Boolean

        ''' <summary>The values of the parameters that the last built query names (@p0, @p1 ...), by name without the "@".</summary>
        Public ReadOnly Property Parameters As New Dictionary(Of String, Object)

        Public Sub SetDbProviderFactory(ByVal factory As DbProviderFactory)
            _factory = factory
        End Sub

        Public Sub SelectFromTable(ByVal table As String)
            _tables.Clear()
            _tables.Add(table)
        End Sub

        Public Sub SelectFromTables(ByVal ParamArray tables() As String)
            _tables.Clear()
            _tables.AddRange(tables)
        End Sub

        Public Sub SelectColumns(ByVal ParamArray columns() As String)
            _selectedColumns.Clear()
            _selectedColumns.AddRange(columns)
        End Sub

        Public Sub SelectColumns(ByVal columns As IEnumerable(Of String))
            SelectColumns(columns.ToArray())
        End Sub

        ''' <summary>
        ''' Replaces any columns chosen before with COUNT(*).
        ''' </summary>
        Public Sub SelectCount()
            SelectColumns("COUNT(*)")
        End Sub

        Public Sub AddJoin(ByVal join As JoinClause)
            _joins.Add(join)
        End Sub

        Public Sub AddJoin(ByVal join As Enums.JoinType, ByVal toTableName As String, ByVal toColumnName As String, ByVal [operator] As Enums.Comparison, ByVal fromTableName As String, ByVal fromColumnName As String)
            _joins.Add(New JoinClause(join, toTableName, toColumnName, [operator], fromTableName, fromColumnName))
        End Sub

        Public Sub AddWhere(ByVal clause As WhereClause)
            _whereStatement.Add(clause)
        End Sub

        Public Function AddWhere(ByVal field As String, ByVal compareValue As Object) As WhereClause
            Return AddWhere(field, Enums.Comparison.Equals, compareValue)
        End Function

        ''' <summary>
        ''' The clause is returned so the caller can give it sub clauses, which ClauseText writes
        ''' against this clause's field.
        ''' </summary>
        Public Function AddWhere(ByVal field As String, ByVal [operator] As Enums.Comparison, ByVal compareValue As Object) As WhereClause
            Dim clause As New WhereClause(field, [operator], compareValue)
            _whereStatement.Add(clause)
            Return clause
        End Function

        Public Sub AddOrderBy(ByVal field As String, ByVal order As Enums.Sorting)
            _orderBy.Add(New OrderByClause(field, order))
        End Sub

        Public Function BuildQuery() As String
            ' Cleared first, so parameter names restart at p0 on each build and Parameters always
            ' matches the text just returned.
            Parameters.Clear()
            Dim sql As New StringBuilder("SELECT ")
            ' No columns gives "SELECT *"; with no tables the FROM clause is left out.
            sql.Append(If(_selectedColumns.Count = 0, "*", String.Join(", ", _selectedColumns)))
            If _tables.Count > 0 Then
                ' Example: tables A and B with AddNOLock and a SqlClientFactory give " FROM A WITH
                ' (NOLOCK), B WITH (NOLOCK)".
                sql.Append(" FROM ").Append(String.Join(", ", _tables.Select(Function(t) t & LockHint()).ToArray()))
            End If
            For Each clause In _joins
                ' Joins follow the FROM list in the order they were added, and their literal
                ' values take parameter numbers in that order.
                sql.Append(JoinText(clause))
            Next
            If _whereStatement.Count > 0 Then
                sql.Append(" WHERE ").Append(String.Join(" AND ", _whereStatement.Select(Function(w) ClauseText(w)).ToArray()))
            End If
            If _orderBy.Count > 0 Then
                ' Any sorting other than Descending is written as ASC.
                sql.Append(" ORDER BY ").Append(String.Join(", ", _orderBy.Select(Function(o) o.FieldName & If(o.SortOrder = Enums.Sorting.Descending, " DESC", " ASC"))))
            End If
            Return sql.ToString()
        End Function

        Private Function LockHint() As String
            ' Any factory other than a SqlClientFactory, or none, gets no hint even when AddNOLock
            ' is set.
            If AddNOLock AndAlso TypeOf _factory Is System.Data.SqlClient.SqlClientFactory Then Return " WITH (NOLOCK)"
            Return String.Empty
        End Function

        Private Function JoinText(ByVal join As JoinClause) As String
            Dim kind As String
            Select Case join.JoinType
                Case Enums.JoinType.InnerJoin
                    kind = " INNER JOIN "
                Case Enums.JoinType.OuterJoin
                    kind = " FULL OUTER JOIN "
                Case Enums.JoinType.RightJoin
                    kind = " RIGHT JOIN "
                ' Any other join type is written as a LEFT JOIN.
                Case Else
                    kind = " LEFT JOIN "
            End Select
            ' Example: an inner join to O from C with ToColumn CustId equal to FromColumn Id, plus
            ' a literal condition Type = 5, gives " INNER JOIN O ON O.CustId = C.Id AND O.Type =
            ' @p0" with Parameters("p0") = 5.
            Dim conditions = join.ColumnList.Select(Function(c) String.Format("{0}.{1} {2} {3}", join.ToTable, c.ToColumn, OperatorText(c.ComparisonOperator),
                                                                               If(c.UseLiteralValue, ParameterFor(c.LiteralValue), join.FromTable & "." & c.FromColumn)))
            Return kind & join.ToTable & LockHint() & " ON " & String.Join(" AND ", conditions)
        End Function

        Private Function ParameterFor(ByVal value As Object) As String
            ' The name comes from the current count, so parameters are numbered p0, p1 ... in the
            ' order they are written, and a name is never reused within a build.
            Dim name As String = "p" & Parameters.Count.ToString(CultureInfo.InvariantCulture)
            Parameters.Add(name, value)
            Return "@" & name
        End Function

        Private Shared Function ClauseText(ByVal clause As WhereClause) As String
            Dim text As New StringBuilder(ConditionText(clause.FieldName, clause.ComparisonOperator, clause.Value))
            If clause.SubClauses.Count = 0 Then Return text.ToString()
            For Each subClause In clause.SubClauses
                text.Append(If(subClause.LogicOperator = Enums.LogicOperator.Or, " OR ", " AND "))
                ' Each sub clause compares the parent clause's field, not a field of its own.
                text.Append(ConditionText(clause.FieldName, subClause.ComparisonOperator, subClause.Value))
            Next
            ' Parentheses are added only when there are sub clauses, so an OR stays inside its
            ' clause when the clauses are ANDed: Status = "A" with an Or sub clause "B" gives
            ' "(Status = 'A' OR Status = 'B')".
            Return "(" & text.ToString() & ")"
        End Function

        Private Shared Function ConditionText(ByVal field As String, ByVal [operator] As Enums.Comparison, ByVal value As Object) As String
            ' Nothing or DBNull becomes IS NOT NULL for NotEquals and IS NULL for every other
            ' operator, whatever it is.
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                Return field & If([operator] = Enums.Comparison.NotEquals, " IS NOT NULL", " IS NULL")
            End If
            If [operator] = Enums.Comparison.In Then
                ' Only a sequence of strings is expanded: {"A","B"} gives "Code IN ('A', 'B')";
                ' any other value is written as the single item of the list through ValueText.
                Dim values = TryCast(value, IEnumerable(Of String))
                If values Is Nothing Then Return field & " IN (" & ValueText(value) & ")"
                Return field & " IN (" & String.Join(", ", values.Select(Function(v) ValueText(v))) & ")"
            End If
            Return field & " " & OperatorText([operator]) & " " & ValueText(value)
        End Function

        Private Shared Function OperatorText(ByVal [operator] As Enums.Comparison) As String
            Select Case [operator]
                Case Enums.Comparison.NotEquals
                    Return "<>"
                Case Enums.Comparison.Like
                    Return "LIKE"
                Case Enums.Comparison.NotLike
                    Return "NOT LIKE"
                Case Enums.Comparison.GreaterThan
                    Return ">"
                Case Enums.Comparison.GreaterOrEquals
                    Return ">="
                Case Enums.Comparison.LessThan
                    Return "<"
                Case Enums.Comparison.LessOrEquals
                    Return "<="
                Case Enums.Comparison.In
                    Return "IN"
                ' Equals and any comparison not listed are written as "=".
                Case Else
                    Return "="
            End Select
        End Function

        Private Shared Function ValueText(ByVal value As Object) As String
            ' A SqlLiteral's text is written unquoted and unescaped.
            If TypeOf value Is SqlLiteral Then Return DirectCast(value, SqlLiteral).Value
            If TypeOf value Is String Then
                Dim text = DirectCast(value, String)
                ' Any string that starts with "@" is written unquoted as a parameter name.
                If text.StartsWith("@", StringComparison.Ordinal) Then Return text
                ' Single quotes are doubled: O'Neil is written as 'O''Neil'.
                Return "'" & text.Replace("'", "''") & "'"
            End If
            ' Dates are quoted in the invariant yyyy-MM-ddTHH:mm:ss form, without fractions of a
            ' second; this test comes before the IFormattable one, which a Date would also pass.
            If TypeOf value Is Date Then Return "'" & DirectCast(value, Date).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) & "'"
            ' Booleans are written as 1 or 0.
            If TypeOf value Is Boolean Then Return If(DirectCast(value, Boolean), "1", "0")
            ' Numbers are written unquoted in the invariant culture, so 1.5 stays "1.5" whatever
            ' the thread culture.
            If TypeOf value Is IFormattable Then Return DirectCast(value, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
            ' Any other value is quoted as its ToString text, with single quotes doubled.
            Return "'" & value.ToString().Replace("'", "''") & "'"
        End Function
    End Class
End Namespace
