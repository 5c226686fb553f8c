' Builds supplier queries over plsuppm, always left-joining plsuppem on supplier. When UseDA0370
' is set, plsuppgm is also joined on supplier and its columns are selected. Table names come from
' FullTableNameFunc, and the key is the 8-character supplier column.
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.Account
Imports Prilelia.IxleVo.Finance.Types


Namespace Data.PL
Public Class SupplierQueryBuilder
    Inherits MasterDataExtQueryBuilderBase

#Region "Properties"

    Public Property UseDA0370 As Boolean

    Public Sub New()

    End Sub

    Public Sub New(useProject As Boolean)

    End Sub

    ''' <summary>
    ''' Takes the function that turns a short table name into the full name used by the table
    ''' properties below.
    ''' </summary>
    Public Sub New(fullTableNameFunc As Func(Of String, String))
        MyBase.New(fullTableNameFunc)
    End Sub

    Protected ReadOnly Property PLSUPPM As String
        Get
            Return Me.FullTableNameFunc("plsuppm")
        End Get
    End Property

    Protected ReadOnly Property PLSUPPEM As String
        Get
            Return Me.FullTableNameFunc("plsuppem")
        End Get
    End Property

    Protected ReadOnly Property PLSUPPGM As String
        Get
            Return Me.FullTableNameFunc("plsuppgm")
        End Get
    End Property

    ''' <summary>
    ''' Qualifies a column with the full plsuppm name, so a field "currency" becomes the full
    ''' plsuppm name followed by ".currency".
    ''' </summary>
    Protected Function FullField(field As String) As String
        Return PLSUPPM & "." & field
    End Function

#End Region

#Region "Abstract Methods"

    Protected Overrides ReadOnly Property MainTableName As String = "plsuppm"

    Public Overrides ReadOnly Property KeyColumnLength As Integer = 8

    Public Overrides ReadOnly Property KeyColumn As String = "supplier"

#End Region

#Region "Query Generation"

    Protected Overrides Sub AddColumns()
        Dim allcolumns As New List(Of String)()

        allcolumns.Add(PLSUPPM & ".*")
        allcolumns.Add(PLSUPPEM & ".*")

        ' Must follow the same UseDA0370 test as JoinMasterTables, or plsuppgm columns would be
        ' selected without the table being joined.
        If Me.UseDA0370 Then allcolumns.Add(PLSUPPGM & ".*")

        MyBase.SelectColumns(allcolumns)

    End Sub

    Protected Overrides Sub JoinMasterTables()
        ' Supplier Join (one way compatible)
        Dim joined As New JoinClause(Enums.JoinType.LeftJoin, PLSUPPEM, PLSUPPM)
        joined.ColumnList.Add(New JoinColumn("supplier", "supplier", Enums.Comparison.Equals))
        MyBase.AddJoin(joined)

        If Me.UseDA0370 Then
            joined = New JoinClause(Enums.JoinType.LeftJoin, PLSUPPGM, PLSUPPM)
            joined.ColumnList.Add(New JoinColumn("supplier", "supplier", Enums.Comparison.Equals))
            MyBase.AddJoin(joined)
        End If

    End Sub

#End Region

End Class
End Namespace
