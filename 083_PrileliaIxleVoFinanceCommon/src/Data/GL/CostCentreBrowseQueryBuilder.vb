' Configures the inherited GL-code browse query for cost centres. It targets the nlcostm table
' keyed on cost_code and returns the code, the long description and the currency. When DetailOnly
' is set, it keeps only codes whose length equals the first element length of the cost-centre code
' structure.
#Region " Imports "
Imports Prilelia.API.Framework.QueryBuilder
#End Region

Namespace Data.GL
        Public Class CostCentreBrowseQueryBuilder : Inherits GLCodeBrowseQueryBuilder

#Region " Class variables "

            Private _MainTableName As String = "nlcostm"
        Private _KeyColumn As String = "cost_code"


#End Region

#Region " Overridden Methods "

            Protected Overrides ReadOnly Property MainTableName() As String
                Get
                    Return Me._MainTableName
                End Get
            End Property

            Public Overrides ReadOnly Property KeyColumn() As String
                Get
                    Return Me._KeyColumn
                End Get
            End Property

            Protected Overrides Sub AddColumns()

                ' These three columns are the ones CostCentreDownloadMapper reads by name, so
                ' renaming one here breaks that mapper.
                Me.SelectColumns("cost_code", "long_description", "currency_code")

            End Sub

            Protected Overrides Sub AddWhereConditions()

                If DetailOnly Then
                    Dim myCostCentreStructure As StructuredCode = CodeStructureProvider.GetCostCentre
                    ' {fn length(...)} is the ODBC escape for string length. For example, if the
                    ' first structure element is 4 characters, only cost codes exactly 4 long are
                    ' browsed.
                    Dim myCostCentreClause As Prilelia.API.Framework.QueryBuilder.WhereClause = New Prilelia.API.Framework.QueryBuilder.WhereClause("{fn length(cost_code)}", Prilelia.API.Framework.QueryBuilder.Enums.Comparison.Equals, myCostCentreStructure.ElementLengths(0))
                    _whereStatement.Add(myCostCentreClause)
                End If


            End Sub

#End Region

        End Class

End Namespace
