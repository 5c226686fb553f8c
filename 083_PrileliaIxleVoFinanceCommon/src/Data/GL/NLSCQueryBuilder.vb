' Query builder over the nominal short-code table nlcodem, which is given the alias nlcodem.
' BuildQuery first runs Build, which sets the FROM table through FullTableNameFunc and then
' chooses the columns; only after that does it call the base builder. Setting Columns replaces the
' default nlcodem.* selection.
Imports Prilelia.IxleVo.Common.Data

Namespace Data.GL

    Public Class NLSCQueryBuilder : Inherits SageQueryBuilder

#Region " Private Members "
        Private _columns As String()
#End Region

#Region " Properties "
        ''' <summary>
        ''' Property used to specify which columns to select
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Columns() As String()
            Get
                Return Me._columns
            End Get
            Set(ByVal value As String())
                Me._columns = value
            End Set
        End Property
#End Region

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' fullTableNameFunc turns the bare name nlcodem into the qualified table name that Build
        ''' uses.
        ''' </summary>
        Public Sub New(ByVal fullTableNameFunc As Func(Of String, String))
            MyBase.New(fullTableNameFunc)
        End Sub

#End Region

#Region " Overridden Methods "

        Protected Sub AddColumns()
            ' Explicit Columns take priority. Otherwise nlcodem.* is added only when no column has
            ' been selected yet, which leaves any earlier selection untouched.
            If _columns IsNot Nothing Then
                Me.SelectColumns(_columns)
            ElseIf _selectedColumns.Count = 0 Then
                Dim _columns As New List(Of String)
                _columns.Add("nlcodem.*")
                Me.SelectColumns(_columns.ToArray)
            End If

        End Sub

        Protected Overridable Sub Build()
            Dim tables As New List(Of String)

            Dim codeMTable As String = Me.FullTableNameFunc.Invoke("nlcodem") & " nlcodem"
            tables.Add(codeMTable)
            Me.SelectFromTables(tables.ToArray)

            Me.AddColumns()
        End Sub

        ''' <summary>
        ''' This is Shadows, not Overrides, so a caller holding the object as its base type gets the
        ''' base BuildQuery, which skips Build and therefore has no FROM table or default columns.
        ''' </summary>
        Public Shadows Function BuildQuery() As String
            Me.Build()
            Return MyBase.BuildQuery()
        End Function
#End Region

    End Class

End Namespace
