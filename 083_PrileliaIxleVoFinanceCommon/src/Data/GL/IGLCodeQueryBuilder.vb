' Two settable options: a CodeStructureProvider and a DetailOnly flag.
Namespace Data.GL
    Public Interface IGLCodeQueryBuilder
        Property CodeStructureProvider As CodeStructureProvider
        Property DetailOnly As Boolean
    End Interface
End Namespace
