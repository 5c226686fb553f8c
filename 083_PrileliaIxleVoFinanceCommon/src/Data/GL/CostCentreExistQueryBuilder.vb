' Points the inherited GL-code existence query at the nlcostm table and its cost_code key; the
' rest of that query comes from the base builder.
Namespace Data.GL

Public Class CostCentreExistQueryBuilder : Inherits GLCodeExistsQueryBuilder

#Region " Class variables "

            ''' <summary>
            ''' Same table and key as the other cost-centre builders, so keep them in step.
            ''' </summary>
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

#End Region

        End Class

End Namespace
