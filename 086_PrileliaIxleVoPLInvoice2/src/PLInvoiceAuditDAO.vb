' Writes and removes rows of the plbataudm audit table through the base DAO's AdoTemplate.
' Statements are written with positional ? placeholders and passed through ConvertParameterString
' together with their parameter collection before execution. Insert must build the parameter set
' before it converts the SQL and fills the values. The parameter names used by SetParameters must
' match those created in CreateParameters.
Imports System.Data
Imports System.Data.Common
Imports Spring.Data.Common
Imports Spring.Data.Core
Imports Spring.Data.Generic
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.PL

''' <summary>
''' Added for the SM008 Convert Task.
''' </summary>
''' <remarks></remarks>
Public Class PLInvoiceAuditDAO
    Inherits SageBaseDAO

    Implements IPLInvoiceAuditDAO

    ''' <summary>
    ''' Initializes a new instance of the <see cref="PLInvoiceAuditDAO" /> class.
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        ' Selects the PL module on the base DAO, which FullTableName and the other base helpers
        ' are then called against.
        MyBase.New(SageModules.PL)
    End Sub

    ''' <summary>
    ''' Returns True whenever the statement runs and never returns False. Any exception is rethrown
    ''' with its original stack trace.
    ''' </summary>
    Public Function Delete(ByVal batchno As String) As Boolean Implements IPLInvoiceAuditDAO.Delete
        Try
            Dim sql As String

            Dim paramsBuilder As IDbParametersBuilder = Me.CreateDbParametersBuilder
            paramsBuilder.Create.Name("batchno").Type(DbType.String)
            Dim params As IDbParameters = paramsBuilder.GetParameters
            ' A Nothing batch number is sent as an empty string, so only rows whose batchno is
            ' empty are deleted rather than comparing against a null.
            params("@batchno").Value = If(batchno, "")

            sql = Me.ConvertParameterString("delete from " & Me.FullTableName("plbataudm") & _
                " where batchno=?", params)

            Me.AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, params)

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Sub Insert(ByVal plInvoiceAudit As PLInvoiceAuditDTO) Implements IPLInvoiceAuditDAO.Insert
        ' Get SQL parameter
        Dim params As IDbParameters = Me.CreateParameters
        ' The SQL is converted against the parameter collection before any values are set, so
        ' conversion relies only on the parameter definitions.
        Dim sql As String = Me.ConvertParameterString(Me.InsertSQL, params)

        ' Set parameter values from the PL invoice audit DTO object
        Me.SetParameters(params, plInvoiceAudit)

        ' Execute the insert
        Me.AdoTemplate.ExecuteScalar(CommandType.Text, sql, params)
    End Sub


    ''' <summary>
    ''' The four placeholders follow the column order batchno, batchtype, batchstat, spare, the same
    ''' order in which CreateParameters defines its parameters.
    ''' </summary>
    Private Function InsertSQL() As String
        Return "INSERT INTO " & Me.FullTableName("plbataudm") & " ( batchno,batchtype,batchstat,spare" & ") " & _
                                "VALUES (?,?,?,?" & ")"

    End Function

    Private Function CreateParameters() As IDbParameters
        Dim paramsBuilder As IDbParametersBuilder = Me.CreateDbParametersBuilder

        ' Sizes 6, 1, 1 and 8 bound the length of each string value sent to the table.
        paramsBuilder.Create.Name("batchno").Type(DbType.String).Size(6)
        paramsBuilder.Create.Name("batchtype").Type(DbType.String).Size(1)
        paramsBuilder.Create.Name("batchstat").Type(DbType.String).Size(1)
        paramsBuilder.Create.Name("spare").Type(DbType.String).Size(8)


        Return paramsBuilder.GetParameters
    End Function

    Private Sub SetParameters(ByRef params As IDbParameters, ByRef plInvoiceAudit As PLInvoiceAuditDTO)

        params("@batchno").Value = plInvoiceAudit.BatchNo
        params("@batchtype").Value = plInvoiceAudit.BatchType
        params("@batchstat").Value = plInvoiceAudit.BatchStatus
        ' A Nothing Spare is written as an empty string. The other three values are passed exactly
        ' as the DTO holds them.
        params("@spare").Value = IIf(plInvoiceAudit.Spare Is Nothing, "", plInvoiceAudit.Spare)

    End Sub
End Class
