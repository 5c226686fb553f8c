Namespace Data
    Partial Public Class SageBaseDAO
        ''' <summary>Runs the SQL text, which takes no parameters, and returns all its rows.</summary>
        Protected Overloads Function GetData(ByVal sqlStatement As String) As System.Data.DataSet
            Return GetData(sqlStatement, Nothing)
        End Function

        ''' <summary>A string parameter of the DAO's provider, named as SQL writes it (for example "@supplier").</summary>
        Protected Function CreateStringParameter(ByVal name As String, ByVal value As String) As System.Data.IDataParameter
            Dim parameter As System.Data.IDbDataParameter = DbProvider.CreateParameter()
            parameter.ParameterName = DbProvider.CreateParameterName(name)
            parameter.DbType = System.Data.DbType.String
            parameter.Value = If(CObj(value), DBNull.Value)
            Return parameter
        End Function

        ''' <summary>True when the DAO's database is an Oracle database.</summary>
        Protected ReadOnly Property IsOracle As Boolean
            Get
                Dim metadata = If(DbProvider Is Nothing, Nothing, DbProvider.DbMetadata)
                Return metadata IsNot Nothing AndAlso metadata.ProductName IsNot Nothing AndAlso metadata.ProductName.IndexOf("Oracle", StringComparison.OrdinalIgnoreCase) >= 0
            End Get
        End Property

        ''' <summary>True when the DAO's database is an Informix database.</summary>
        Protected ReadOnly Property IsInformix As Boolean
            Get
                Dim metadata = If(DbProvider Is Nothing, Nothing, DbProvider.DbMetadata)
                Return metadata IsNot Nothing AndAlso metadata.ProductName IsNot Nothing AndAlso metadata.ProductName.IndexOf("Informix", StringComparison.OrdinalIgnoreCase) >= 0
            End Get
        End Property
    End Class
End Namespace
