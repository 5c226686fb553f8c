Imports Spring.Data.Common
Imports Spring.Data.Generic

Namespace Data
    ''' <summary>
    ''' Base of the data access objects: the DB provider, the AdoTemplate over it, and plain
    ''' DataSet queries with ADO.NET parameters.
    ''' </summary>
    Public MustInherit Class DataHelper2
        Inherits AdoDaoSupport

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal dbProvider As IDbProvider)
            Me.DbProvider = dbProvider
        End Sub

        ''' <summary>
        ''' Runs the SQL text with the parameters and returns all its rows.
        ''' </summary>
        Protected Overridable Function GetData(ByVal sqlStatement As String, ByVal params() As IDataParameter) As DataSet
            Dim parameters As IDbParameters = CreateDbParameters()
            If params IsNot Nothing Then
                For Each param As IDataParameter In params
                    parameters.DataParameterCollection.Add(param)
                Next
            End If
            Return AdoTemplate.ClassicAdoTemplate.DataSetCreateWithParams(CommandType.Text, sqlStatement, parameters)
        End Function
    End Class
End Namespace
