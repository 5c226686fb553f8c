' Builds the full cost-centre record query. It selects every column of nlcostm and adds the base
' GL-code conditions. When DetailOnly is set, it also adds a length filter tied to the cost-centre
' code structure. It adds no joins to other master tables.
#Region " Imports "
Imports Prilelia.API.Framework.QueryBuilder

#End Region

Namespace Data.GL

''' <summary>
''' QueryBuilder Class to build a query specific to Cost Centre
''' </summary>
''' <remarks></remarks>
Public Class CostCentreQueryBuilder : Inherits GLCodeQueryBuilder


#Region " Class variables "

        Private _KeyColumn As String = "cost_code"
    Private _MainTableName As String = "nlcostm"

#End Region

    Public Overrides ReadOnly Property KeyColumn() As String
            Get
                Return Me._KeyColumn
            End Get
        End Property

#Region " Overridden Methods "

        Protected Overrides Sub AddColumns()

            Dim _columns As New List(Of String)
            ' The table-qualified wildcard returns every nlcostm column and nothing from any other
            ' table.
            _columns.Add(MainTableFullName() & ".*")
            Me.SelectColumns(_columns.ToArray)

        End Sub

        Protected Overrides Sub AddWhereConditions()
            ' The base conditions are added first, and the length filter is appended after them.
            MyBase.AddWhereConditions()

            If DetailOnly Then
                Dim myCostCentreStructure As StructuredCode = CodeStructureProvider.GetCostCentre
                ' Example: with a first structure element of 3, the code ABC passes and ABC01 is
                ' excluded.
                Dim myCostCentreClause As Prilelia.API.Framework.QueryBuilder.WhereClause = New Prilelia.API.Framework.QueryBuilder.WhereClause("{fn length(cost_code)}", Prilelia.API.Framework.QueryBuilder.Enums.Comparison.Equals, myCostCentreStructure.ElementLengths(0))
                _whereStatement.Add(myCostCentreClause)
            End If

        End Sub

    Protected Overrides ReadOnly Property MainTableName() As String
        Get
            Return Me._MainTableName
        End Get
    End Property

    ''' <summary>
    ''' Overriding with an empty body means the base join step is replaced, so nlcostm is queried
    ''' alone.
    ''' </summary>
    Protected Overrides Sub JoinMasterTables()

    End Sub


#End Region


End Class

End Namespace
