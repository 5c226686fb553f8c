' Extends the select builder with the configuration and table-name resolver that SageBaseDAO
' assigns. Only the resolver constructor selects the SqlClient provider factory.
Imports Prilelia.API.Framework.QueryBuilder

Namespace Data
Public Class SageQueryBuilder
    Inherits SelectQueryBuilder

    Public Property SageConfig As Types.Interfaces.ISageConfiguration
    Public Property ProjectConfig As Types.Interfaces.IProjectConfiguration

    Public Property FullTableNameFunc As Func(Of String, String)

    Public Sub New(ByVal fullTableNameFunc As Func(Of String, String))
        Me.FullTableNameFunc = fullTableNameFunc
        SetDbProviderFactory(System.Data.Common.DbProviderFactories.GetFactory("System.Data.SqlClient"))
    End Sub
    Public Sub New()
    End Sub
End Class
End Namespace
