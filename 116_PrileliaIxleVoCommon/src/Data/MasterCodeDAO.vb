' Provides the shared data access for master records keyed by a string code, and leaves subclasses
' to supply the table name, the query builders, the browse mapper and the database helper. Reads
' build SQL through a query builder, pass through the AddRestrictions hooks, and map rows with a
' DTOMapper over the cached database helper. GetData by code and both Exists checks are cached per
' parameter in the company cache, and Save and Delete clear that cache by type. Save walks every
' table in the helper's bindings. It inserts rows that were not found at load and updates those
' that were, optionally inside a transaction from TransactionManager.
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Framework.Helper
Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.API.Framework.Cache

Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Data.Master

Imports Spring.Transaction.Interceptor
Imports Spring.Transaction

Namespace Data

''' <summary>
''' Raised when an update statement ran but changed no rows; the message carries the table and SQL,
''' and the parameters are accepted but not kept.
''' </summary>
Public Class UpdateException
    Inherits Exception

    Public Sub New(ByVal tableName As String, ByVal updateSQL As String, ByVal dbParameters As Spring.Data.Common.IDbParameters)
        MyBase.New(String.Format("Error running update for table {0} using sql {1}", tableName, updateSQL))
    End Sub

End Class
''' <summary>
''' Raised when the update statement itself throws; it derives from the Spring data access exception
''' and puts the caller's text before the table and SQL.
''' </summary>
Public Class UpdateException1
    Inherits Spring.Dao.DataAccessException

    Public Sub New(ByVal additionalMessage As String, ByVal tableName As String, ByVal updateSQL As String, ByVal dbParameters As Spring.Data.Common.IDbParameters)
        MyBase.New(String.Format(additionalMessage + " Error running update for table {0} using sql {1}", tableName, updateSQL))
    End Sub

End Class
''' <summary>
''' TDTO must supply the Key, IsDirty, IsNew, RecordsFound and DoLowContention state that the reads
''' and Save rely on; TBrowseDTO is produced only by the browse mapper.
''' </summary>
Public MustInherit Class MasterCodeDAO(Of TDTO As {MasterRecordDTO, New}, TBrowseDTO)
    Inherits SageBaseDAO
    Implements IMasterCodeDAO(Of TDTO, TBrowseDTO)

#Region "Cache configuration"

    ''' <summary>
    ''' The cache attributes on reads and the invalidate attributes on Save and Delete all name this
    ''' cache, so saving or deleting drops cached reads for the type.
    ''' </summary>
    Protected Const CacheName As String = "SageMasterCompanyCache"
    Protected Const UseTypeNameInCacheKey As Boolean = True

#End Region

#Region "Contruction"
    Public Sub New(ByVal sageModule As SageModules)
        MyBase.New(sageModule)
        ' Single-code reads default to NOLOCK hints; set UseNOLOCKforGetData to False to read with
        ' normal locking.
        UseNOLOCKforGetData = True
    End Sub
#End Region

#Region "Interface properties"
    ''' <summary>
    ''' Name of the main table; Save uses its presence in RecordsFound to tell an existing record
    ''' from a new one and to decide IsSaved.
    ''' </summary>
    Protected MustOverride ReadOnly Property MasterTableName As String

    ''' <summary>
    ''' Used only by Save when the DTO asks for low contention, and it must be assigned in that
    ''' case.
    ''' </summary>
    Public Property TransactionManager As Spring.Transaction.IPlatformTransactionManager

#End Region

#Region "Interface Methods"

    <InvalidateCacheByTypeAttribute(CacheName)>
    Public MustOverride Sub Delete(code As String) Implements IMasterCodeDAO(Of TDTO, TBrowseDTO).Delete
    ''' <summary>
    ''' Delegates to the code overload using the DTO's Key.
    ''' </summary>
    Public Overridable Function GetData(dto As TDTO) As TDTO Implements IMasterRecordDAO(Of TDTO).GetData
        Return GetData(dto.Key)
    End Function

    Protected MustOverride Overloads Function CreateQueryBuilder() As MasterDataExtQueryBuilderBase
    Protected MustOverride Function CreateBrowseQueryBuilder() As MasterDataQueryBuilderBase
    Protected MustOverride Function CreateExistsQueryBuilder() As MasterDataExistsQueryBuilderBase
    Protected MustOverride Function CreateBrowseMapper() As Spring.Data.Generic.IRowMapper(Of TBrowseDTO)
    Protected MustOverride Function CreateDBHelper() As MasterDBHelper(Of TDTO)

    <CacheResultsByParameterAttribute(CacheName, True)>
    Public Overridable Function GetData(code As String) As TDTO Implements IMasterCodeDAO(Of TDTO, TBrowseDTO).GetData
        ' The bindings result is discarded; the call runs before the query builder and mapper are
        ' built.
        Me.GetDBHelper.GetDTOToDBBindings()
        Dim results As TDTO
        Dim sql As String = String.Empty
        ' Counts executions of this body for ICacheDataAccessed.
        DataAccessed += 1

        Dim qb = CreateQueryBuilder()

        With qb
            .AddNOLock = UseNOLOCKforGetData
            ' The placeholder is "@" plus the bare key column name, which matches the parameter
            ' name passed to QueryForObject below.
            .AddWhere(.KeyColumnWithTable, "@" & .KeyColumn)
        End With
        ' Subclass hook, applied to the builder before SQL is generated and again to the finished
        ' text.
        AddRestrictions(qb)
        sql = qb.BuildQuery()
        AddRestrictions(sql)

        ' The key is bound as DbType.String with the builder's KeyColumnLength.
        ' A code with no record gives Nothing, which callers test for (a new record, a code not found).
        Try
            results = MyBase.AdoTemplate.QueryForObject(Of TDTO)(CommandType.Text, sql, CreateMapper(), qb.KeyColumn, DbType.String, qb.KeyColumnLength, code)
        Catch ex As Spring.Dao.EmptyResultDataAccessException
            results = Nothing
        End Try
        Return results

    End Function

    ''' <summary>
    ''' Returns every record of the type, limited only by AddRestrictions.
    ''' </summary>
    Public Overridable Function GetData() As IEnumerable(Of TDTO) Implements IMasterCodeDAO(Of TDTO, TBrowseDTO).GetData
        Me.GetDBHelper.GetDTOToDBBindings()
        Dim qb = CreateQueryBuilder()
        Return ReturnListQuery(qb)
    End Function

    Public Overridable Function GetData(keyList As List(Of String)) As IEnumerable(Of TDTO) Implements IMasterRecordDAO(Of TDTO).GetData
        Me.GetDBHelper.GetDTOToDBBindings()
        Dim qb = CreateQueryBuilder()
        ' With CodeList set, the builder matches any of the codes; an empty list adds no filter
        ' and returns all rows.
        qb.CodeList = keyList
        Return ReturnListQuery(qb)
    End Function

    ''' <summary>
    ''' Shared path for the list reads: restrictions, BuildQuery(True), then mapping. ToList runs
    ''' the query now rather than on enumeration.
    ''' </summary>
    Protected Overridable Function ReturnListQuery(qb As MasterDataExtQueryBuilderBase) As IEnumerable(Of MasterRecordDTO)
        AddRestrictions(qb)
        Dim sql As String = qb.BuildQuery(True)
        AddRestrictions(sql)
        Return MyBase.AdoTemplate.QueryWithRowMapper(Of TDTO)(CommandType.Text, sql, CreateMapper()).ToList()
    End Function

    ''' <summary>
    ''' The builder skips blank bounds, so Nothing for both returns every record, and a single bound
    ''' gives an open-ended range.
    ''' </summary>
    Public Overridable Function GetData(ByVal fromCode As String, ByVal toCode As String) As System.Collections.Generic.IList(Of TDTO) Implements IMasterCodeDAO(Of TDTO, TBrowseDTO).GetData
        Dim qb = CreateQueryBuilder()
        qb.FromCode = fromCode
        qb.ToCode = toCode
        Return ReturnListQuery(qb)
    End Function

    Public Overridable Function Exists(dto As TDTO) As Boolean Implements IMasterRecordDAO(Of TDTO).Exists
        Return Exists(dto.Key)
    End Function

    <CacheResultsByParameterAttribute(CacheName, True)>
    Public Overridable Function Exists(ByVal code As String) As Boolean Implements IMasterCodeDAO(Of TDTO, TBrowseDTO).Exists
        Return InternalExists(code, False)
    End Function

    ''' <summary>
    ''' Counts matching rows with the exists builder, binds the key as a String of size 16, and
    ''' returns true for any count above zero.
    ''' </summary>
    Private Function InternalExists(code As String, applyRestrictions As Boolean) As Boolean
        Dim sql As String = String.Empty
        DataAccessed += 1
        Dim qb = CreateExistsQueryBuilder()
        With qb
            .SelectCodeValue = code
        End With
        If applyRestrictions Then
            AddRestrictions(qb)
        End If
        sql = qb.BuildQuery()
        If (applyRestrictions) Then
            AddRestrictions(sql)
        End If
        Dim count As Integer = AdoTemplate.ExecuteScalar(CommandType.Text, sql, qb.KeyColumn, DbType.String, 16, code)
        Return count > 0
    End Function

    ''' <summary>
    ''' Same count as Exists but with AddRestrictions applied to builder and SQL; it is cached
    ''' separately per code.
    ''' </summary>
    <CacheResultsByParameterAttribute(CacheName, True)>
    Public Function ExistAfterRestrictions(ByVal code As String) As Boolean Implements IMasterCodeDAO(Of TDTO, TBrowseDTO).ExistAfterRestrictions
        Return InternalExists(code, True)
    End Function

    ''' <summary>
    ''' Not called by Save, which asks the helper directly.
    ''' </summary>
    Protected Overridable Function GetChanges(masterTableDTO As TDTO) As MasterTablesUpdateResults
        Return GetDBHelper().CreateChangedFieldsList(masterTableDTO)
    End Function


    <InvalidateCacheByTypeAttribute(CacheName)>
    Public Overridable Sub Save(masterTableDTO As TDTO) Implements IMasterRecordDAO(Of TDTO).Save

        ' Clean, already stored DTOs are skipped entirely: no SQL, no transaction, and IsSaved is
        ' left untouched.
        If masterTableDTO.IsDirty Or masterTableDTO.IsNew Then

            Dim tablesUsed As List(Of String) = GetDBHelper.GetDTOToDBBindings.GetTables()
            Dim db As MasterDBHelper(Of TDTO) = Me.GetDBHelper
            Dim changedFieldList As MasterTablesUpdateResults = Nothing
            Dim newFieldList As MasterTablesUpdateResults = Nothing

            ' Changed fields are computed up front when the master row was read at load time,
            ' otherwise on the first update.
            If masterTableDTO.RecordsFound.Contains(MasterTableName) Then
                changedFieldList = db.CreateChangedFieldsList(masterTableDTO)
            End If

            ' Reset so that FieldsUpdated ends up as the sum of UpdateRow results for this save
            ' only.
            masterTableDTO.FieldsUpdated = 0

            Dim transactionStatus As Spring.Transaction.ITransactionStatus = Nothing
            ' Without low contention no transaction is opened here, so each statement stands alone
            ' and a failure leaves earlier tables written.
            If masterTableDTO.DoLowContention Then
                transactionStatus = TransactionManager.GetTransaction(Nothing)
            End If

            Try
            ' Tables are handled in binding order. A table missing from RecordsFound gets an
            ' insert and one present gets an update; each field list is built at most once.
            For Each s As String In tablesUsed
                If Not GetDBHelper.IgnoreThisTable(s) Then
                    If Not masterTableDTO.RecordsFound.Contains(s) Then
                        If newFieldList Is Nothing Then
                            newFieldList = db.CreateNewFieldsList(masterTableDTO)
                        End If
                        InsertRow(s, masterTableDTO, newFieldList)
                    Else
                        If changedFieldList Is Nothing Then
                            changedFieldList = db.CreateChangedFieldsList(masterTableDTO)
                        End If
                        masterTableDTO.FieldsUpdated = masterTableDTO.FieldsUpdated + UpdateRow(s, masterTableDTO, changedFieldList)
                    End If
                End If
            Next
            Catch
                ' Rolls back only the transaction opened above, then rethrows the original
                ' exception unchanged.
                If Not transactionStatus Is Nothing Then
                    TransactionManager.Rollback(transactionStatus)
                End If
                Throw
            End Try
            ' A record whose master row was not found is marked saved after its inserts, and an
            ' existing one only if an update changed fields. E.g. master found with 3 changed
            ' fields and a second table not found: that table is inserted, the master update
            ' returns 3, and IsSaved becomes true.
            If masterTableDTO.RecordsFound.Contains(MasterTableName) = False Then
                masterTableDTO.IsSaved = True
            ElseIf masterTableDTO.FieldsUpdated > 0 Then
                masterTableDTO.IsSaved = True
            End If

            ' Commit follows the IsSaved marking; with no transaction the writes are already
            ' applied.
            If Not transactionStatus Is Nothing Then
                TransactionManager.Commit(transactionStatus)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns whether an insert ran, which Save ignores. No SQL runs when the table has no entry
    ''' in the field list, SaveThisTable declines it, or it has no parameters.
    ''' </summary>
    Protected Overridable Function InsertRow(ByVal tableName As String, ByVal masterTableDTO As TDTO, ByVal changedFields As MasterTablesUpdateResults) As Boolean

        Dim FieldsUpdated As Boolean

        If Not changedFields.ContainsKey(tableName) OrElse Not SaveThisTable(tableName, masterTableDTO) Then
            FieldsUpdated = False
        Else
            Dim updateParams = changedFields(tableName).UpdateParams
            If updateParams.Count > 0 Then
                Dim helper = Me.GetDBHelper()
                ' The helper stores the generated SQL and parameters per table, so
                ' InsertDBParameters and InsertSQLs are read after this call for the same table
                ' name.
                helper.GenerateInsertSQL(tableName, changedFields)
                Dim params As Spring.Data.Common.IDbParameters = helper.InsertDBParameters(tableName)
                MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, helper.InsertSQLs(tableName), params)
                helper = Nothing
                FieldsUpdated = True
            Else
                FieldsUpdated = False
            End If
        End If
        Return FieldsUpdated
    End Function

    ''' <summary>
    ''' Runs a given statement inside a declarative Spring transaction; the save path shown here
    ''' does not call it.
    ''' </summary>
    <TransactionAttribute()>
    Protected Sub Create(ByVal sql As String, ByVal parameters As Spring.Data.Common.IDbParameters)
        MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, sql, parameters)
    End Sub

    ''' <summary>
    ''' Returns the count of changed fields for the table, not rows, so FieldsUpdated totals fields
    ''' across tables.
    ''' </summary>
    Protected Overridable Function UpdateRow(ByVal tableName As String, masterTableDTO As TDTO, ByVal changedFields As MasterTablesUpdateResults) As Integer
        Dim numUpdated As Integer
        If Not changedFields.ContainsKey(tableName) OrElse Not SaveThisTable(tableName, masterTableDTO) Then
            numUpdated = 0
        Else
            Dim tableParams As DBKeysParamsAndValues = changedFields(tableName)
            If tableParams.UpdateParams.Count > 0 Then
                Dim helper = Me.GetDBHelper()
                helper.GenerateUpdateSQL(tableName, masterTableDTO, changedFields)
                Dim params As Spring.Data.Common.IDbParameters = helper.GetUpdateDBParameterBuilder.GetParameters()
                Dim recUpdated As Integer
                Try
                    recUpdated = MyBase.AdoTemplate.ExecuteNonQuery(CommandType.Text, helper.GetUpdateSQL, params)
                Catch ex As Exception
                    ' Any exception from the statement is replaced by UpdateException1 carrying
                    ' "Record in use - "; the original is not attached as an inner exception.
                    Throw New UpdateException1("Record in use - ", tableName, helper.GetUpdateSQL, params)
                End Try

                ' Zero affected rows means the helper's WHERE matched nothing. This is raised as
                ' UpdateException, which Save turns into a rollback when it holds a transaction.
                If recUpdated = 0 Then
                    Throw New UpdateException(tableName, helper.GetUpdateSQL, params)
                Else
                    numUpdated = tableParams.UpdateParams.Count
                End If

            Else
                numUpdated = 0
            End If
        End If
        Return numUpdated
    End Function

    ''' <summary>
    ''' Hook that lets subclasses skip writing a table; by default every bound table is written.
    ''' </summary>
    Protected Overridable Function SaveThisTable(ByVal tableName As String, masterTableDTO As TDTO) As Boolean
        Return True
    End Function

    <InvalidateCacheByTypeAttribute(CacheName)>
    Public Overridable Sub Delete(dto As TDTO) Implements IMasterRecordDAO(Of TDTO).Delete
        Me.Delete(dto.Key)
    End Sub

    ''' <summary>
    ''' The default restriction hooks do nothing; overriding them is what narrows the restricted
    ''' reads.
    ''' </summary>
    Protected Overridable Sub AddRestrictions(qb As SageQueryBuilder)

    End Sub

    Protected Overridable Sub AddRestrictions(sql As String)

    End Sub

    ''' <summary>
    ''' Each call builds a new mapper over the cached helper.
    ''' </summary>
    Protected Overridable Function CreateMapper() As Spring.Data.Generic.IRowMapper(Of TDTO)

        Return New DTOMapper(Of TDTO)(Me.GetDBHelper)

    End Function

    ''' <summary>
    ''' Browse reads skip AddRestrictions; BeforeCreateBrowseSQL is the only hook before the SQL is
    ''' generated.
    ''' </summary>
    Public Overridable Function GetBrowseData() As List(Of TBrowseDTO) Implements IMasterCodeDAO(Of TDTO, TBrowseDTO).GetBrowseData
        Dim sql As String
        Dim results As IEnumerable(Of TBrowseDTO)
        Dim qb = CreateBrowseQueryBuilder()
        BeforeCreateBrowseSQL(qb)
        sql = qb.BuildQuery(True)
        results = MyBase.AdoTemplate.QueryWithRowMapper(Of TBrowseDTO)(CommandType.Text, sql, CreateBrowseMapper())
        Return results.ToList
    End Function

    Protected Overridable Sub BeforeCreateBrowseSQL(ByVal masterDataQueryBuilderBase As MasterDataQueryBuilderBase)

    End Sub

#End Region


    Property UseNOLOCKforGetData As Boolean Implements IMasterRecordDAO(Of TDTO).UseNOLOCKforGetData

    ''' <summary>
    ''' Fetches the helper from the company cache, creating it with CreateDBHelper on the first call
    ''' for this DTO type.
    ''' </summary>
    Protected Function GetDBHelper() As MasterDBHelper(Of TDTO)
        Return MyBase.GetDBHelper(Of TDTO)(AddressOf CreateDBHelper)
    End Function


End Class

End Namespace
