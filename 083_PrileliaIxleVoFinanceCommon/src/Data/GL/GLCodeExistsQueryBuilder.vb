' Exists-check counterpart of the GL browse builder. It holds the same code structure provider and
' detail-only settings that GLCodeDAO assigns through IGLCodeQueryBuilder.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Data.GL
    Public MustInherit Class GLCodeExistsQueryBuilder
        Inherits MasterDataExistsQueryBuilderBase
        Implements IGLCodeQueryBuilder

        Public Property CodeStructureProvider As CodeStructureProvider Implements IGLCodeQueryBuilder.CodeStructureProvider
        Public Property DetailOnly As Boolean Implements IGLCodeQueryBuilder.DetailOnly

    End Class
End Namespace
