' Abstract base for GL code data queries that holds the settings GLCodeDAO injects through
' IGLCodeQueryBuilder.
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types.Interfaces


Namespace Data.GL
    Public MustInherit Class GLCodeQueryBuilder
        Inherits MasterDataExtQueryBuilderBase
        Implements IGLCodeQueryBuilder

        Public Property DetailOnly As Boolean Implements IGLCodeQueryBuilder.DetailOnly

        ''' <summary>
        ''' Every GL code data query built from this class reports a key column length of 16
        ''' characters.
        ''' </summary>
        Public Overrides ReadOnly Property KeyColumnLength As Integer
            Get
                Return 16
            End Get
        End Property

        Public Property CodeStructureProvider As CodeStructureProvider Implements IGLCodeQueryBuilder.CodeStructureProvider

    End Class

End Namespace
