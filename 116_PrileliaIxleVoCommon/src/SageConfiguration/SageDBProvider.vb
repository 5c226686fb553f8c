Imports Prilelia.IxleVo.Common.Types

Namespace SageConfiguration
    ''' <summary>
    ''' The DB provider every IxleVo DAO runs on. It hands each call to the provider of the
    ''' selected company's connection (set when the connection is opened) and knows how a table
    ''' of a module is named in that company: the module's prefix (its database), the SQL owner
    ''' (schema), then the table.
    ''' </summary>
    Public Class SageDBProvider
        Inherits Spring.Data.Common.DelegatingDbProvider

        Public Sub New()
        End Sub

        Public Sub New(targetDbProvider As Spring.Data.Common.IDbProvider)
            MyBase.New(targetDbProvider)
        End Sub

        ''' <summary>The table prefix of each module of the selected company.</summary>
        Public ReadOnly Property Modules As New SageModuleConfigList

        ''' <summary>The SQL owner of the company's tables; blank when the tables need none.</summary>
        Public Property Schema As String

        ''' <summary>
        ''' For example prefix "sage1", schema "scheme" and table "nlmastm" give
        ''' "sage1.scheme.nlmastm"; with no prefix "scheme.nlmastm"; with neither "nlmastm".
        ''' </summary>
        Public Function FullTableName(modulePath As String, tableName As String) As String
            Dim owner As String = If(String.IsNullOrWhiteSpace(Schema), String.Empty, Schema.Trim() & ".")
            If String.IsNullOrWhiteSpace(modulePath) Then
                Return owner & tableName
            End If
            Return modulePath.Trim() & "." & owner & tableName
        End Function
    End Class
End Namespace
