' Reads and writes rows of a batch audit table keyed by batchno, each row holding a batch's
' status, type and a spare field. Derived classes name the table through TableName, and every
' statement qualifies it with FullTableName from the base DAO. Insert, Update, Delete and Exist
' send values as named parameters through AdoTemplate. GetData builds its query text, loads a
' DataSet through the base GetData and lets BuildDTO turn the first row into a BatchAuditDTO. The
' write methods return True whenever no exception is thrown, whether or not a row was affected.
Imports System.Data
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types
Imports Spring.Data.Common


Namespace Data

    Public MustInherit Class BatchAuditDAO
        Inherits SageBaseDAO
        Implements IBatchAuditDAO

        ''' <summary>
        ''' Unqualified table name from the derived class; every statement here is built against it,
        ''' so it must be set before any call.
        ''' </summary>
        Public MustOverride ReadOnly Property TableName As String

        Public Sub New()
            MyBase.New(SageModules.SageLedger)
        End Sub

        ''' <summary>
        ''' Each of the four properties must be non-null, since TrimEnd is called on it; trailing
        ''' spaces are dropped before the row is written.
        ''' </summary>
        Public Function Insert(ByVal bataud As BatchAuditDTO) As Boolean Implements IBatchAuditDAO.Insert
            Try
                Dim dbp = CreateDbParametersBuilder
                With dbp
                    .Create.Name("batchno").Type(DbType.String).Value(bataud.BatchNo.TrimEnd)
                    .Create.Name("batchstat").Type(DbType.String).Value(bataud.Batchstat.TrimEnd)
                    .Create.Name("batchtype").Type(DbType.String).Value(bataud.Batchtype.TrimEnd)
                    .Create.Name("spare").Type(DbType.String).Value(bataud.Spare.TrimEnd)
                End With

                Dim sql As String = "INSERT INTO " + FullTableName(TableName) + " (batchno,batchstat,batchtype,spare) " +
                    "VALUES (@batchno,@batchstat,@batchtype,@spare)"

                AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, dbp.GetParameters)

            Catch ex As Exception
                Throw
            End Try
            Return True
        End Function


        ''' <summary>
        ''' Values pass through GetValueOrDefault rather than TrimEnd as in Insert, and a null
        ''' BatchNo is sent as an empty string.
        ''' </summary>
        Public Function Update(ByVal batchAud As BatchAuditDTO) As Boolean Implements IBatchAuditDAO.Update
            Try
                Dim dbp = CreateDbParametersBuilder
                With dbp
                    .Create.Name("batchstat").Type(DbType.String).Value(batchAud.Batchstat.GetValueOrDefault())
                    .Create.Name("batchtype").Type(DbType.String).Value(batchAud.Batchtype.GetValueOrDefault())
                    .Create.Name("spare").Type(DbType.String).Value(batchAud.Spare.GetValueOrDefault())
                    .Create.Name("batchno").Type(DbType.String).Value(If(batchAud.BatchNo, String.Empty))
                End With

                Dim sql As String = " update " + FullTableName(TableName) + " set batchstat = @batchstat, " +
                    "batchtype = @batchtype, spare = @spare where batchno = @batchno"
                AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, dbp.GetParameters)

            Catch ex As Exception
                Throw
            End Try
            Return True
        End Function

        Public Function Delete(ByVal batchAud As BatchAuditDTO) As Boolean Implements IBatchAuditDAO.Delete
            Try
                Dim dbp = CreateDbParametersBuilder
                dbp.Create.Name("batchno").Type(DbType.String).Value(If(batchAud.BatchNo, String.Empty))
                Dim sql As String = " delete from " + FullTableName(TableName) + " where batchno=@batchno"
                AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, dbp.GetParameters)
            Catch ex As Exception
                Throw
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Any count above zero gives True, so duplicate batch numbers also report True.
        ''' </summary>
        Public Function Exist(ByVal batchno As String) As Boolean Implements IBatchAuditDAO.Exist
            Try
                Dim dbp = CreateDbParametersBuilder
                dbp.Create.Name("batchno").Type(DbType.String).Value(If(batchno, String.Empty))
                Dim sql As String = String.Format("select count(*) from {0} where batchno=@batchno", FullTableName(TableName))
                Return (CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sql, dbp.GetParameters)) > 0)
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Function GetData(ByVal batchNo As String) As BatchAuditDTO Implements IBatchAuditDAO.GetData
            ' The batch number goes into the SQL text rather than a parameter; single quotes are
            ' doubled, so a value such as A'1 stays one literal.
            Dim sql As String = "select * from " & FullTableName(TableName) & " where batchno = '" & If(batchNo, String.Empty).Replace("'", "''") & "'"
            Dim ds = MyBase.GetData(sql)
            Dim baudt As New BatchAuditDTO
            ' With no matching row an empty BatchAuditDTO is returned rather than Nothing; with
            ' several matches only the first row is used.
            If ds.Tables(0).Rows.Count > 0 Then
                baudt = Me.BuildDTO(ds.Tables(0).Rows(0))
            End If
            Return baudt
        End Function

        ''' <summary>
        ''' Each column is cast straight to String, so all four columns must hold non-null values.
        ''' </summary>
        Private Function BuildDTO(ByVal row As DataRow) As BatchAuditDTO
            Return New BatchAuditDTO With {
    .BatchNo = CType(row("batchno"), String),
        .Batchstat = CType(row("batchstat"), String),
        .Batchtype = CType(row("batchtype"), String),
        .Spare = CType(row("spare"), String)
    }

        End Function


    End Class

End Namespace
