' Abstract browse query builder for GL codes. It exposes the code structure provider and the
' detail-only flag through IGLCodeQueryBuilder, so GLCodeDAO can set them on any subclass.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Data.GL
    Public MustInherit Class GLCodeBrowseQueryBuilder
        Inherits MasterDataQueryBuilderBase
        Implements IGLCodeQueryBuilder


        Public Property CodeStructureProvider As CodeStructureProvider Implements IGLCodeQueryBuilder.CodeStructureProvider
        Public Property DetailOnly As Boolean Implements IGLCodeQueryBuilder.DetailOnly

    End Class
End Namespace
