' Drives reading, existence checks, deletion and saving of financial batches, while derived
' classes supply table names, SQL, parameter sets and DTO builders. A batch spans its main table,
' an audit table and optional project, DA0370 and DA0659 tables. SaveBatch creates every parameter
' set and insert statement into shared fields and writes audit data once. It then feeds each
' item's details through the Add and Set hooks, calling ExecuteInsert for every page of ten detail
' lines. GetBatch reverses this, rebuilding one item per row and up to ten details from its
' nl_codesNN columns.
Imports Spring.Data.Generic
Imports Spring.Util

Imports Prilelia.API.Common.Extensions
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Data


    Public MustInherit Class FinanceBatchDAO
        Inherits Prilelia.IxleVo.Common.Data.SageBaseDAO
        Implements IFinanceBatchDAO

        Public MustOverride Function GetBatchesForType(batchType As String) As IEnumerable(Of FinancialBatchDTO) Implements IFinanceBatchDAO.GetBatchesForType

        Public MustOverride Function ItemExistsOnBatch(accountNo As String, itemNo As String, checkBatch As String, excludeBatch As Boolean) As String Implements IFinanceBatchDAO.ItemExistsOnBatch

        ''' <summary>
        ''' Column holding the batch number in TableName and in the DA0370 and DA0659 tables; the
        ''' audit table is always matched on batchno and the project table on batch_num.
        ''' </summary>
        Protected MustOverride ReadOnly Property BatchNoField As String

        Protected MustOverride ReadOnly Property TableName As String
        Protected MustOverride ReadOnly Property AuditTableName As String

        Protected MustOverride Function CreateGetDataQueryBuilder() As FinanceBatchQueryBuilder

        Protected MustOverride Function BuildBatchDTO(row As DataRow) As IFinancialBatch

        Protected MustOverride Function BuildItemDTO(finBatch As IFinancialBatch, row As DataRow) As IFinancialTransItem

        ''' <summary>
        ''' Called for each slot 1 to 10 whose nl_codes column is not null; GetBatch discards the
        ''' return value, so any link from item to detail has to be made inside the override.
        ''' </summary>
        Protected MustOverride Function BuildDetailDTO(financialTransItem As IFinancialTransItem, row As DataRow, idx As Integer) As IFinancialTransDetail

        Protected MustOverride Sub InsertAuditData(finBatch As IFinancialBatch)
        Protected MustOverride Sub SetBatchParameters(finBatch As IFinancialBatch)
        Protected MustOverride Sub SetItemParameters(transItem As IFinancialTransItem, pageNo As Integer)
        ''' <summary>
        ''' Both this and AddDetailRecords receive the line number within the current page (1 to
        ''' 10), not a running count across the item.
        ''' </summary>
        Protected MustOverride Sub SetDetailParameters(finDetails As IFinancialTransDetail, pageNo As Integer, idx As Integer)

        ''' <summary>
        ''' Supplies the filler detail that pads a partial last page up to ten lines; one instance
        ''' is reused for every padding slot of an item.
        ''' </summary>
        Protected MustOverride Function CreateBlankDetail() As IFinancialTransDetail

        Protected MustOverride ReadOnly Property ProjectTable As String

        Protected MustOverride ReadOnly Property DA0370Table As String
        Protected MustOverride ReadOnly Property DA0659Table As String

        ''' <summary>
        ''' Parameter sets for the main, project, DA0370 and DA0659 inserts; SaveBatch creates them
        ''' and the Set hooks fill them before ExecuteInsert sends them.
        ''' </summary>
        Protected ParamsBat As Spring.Data.Common.IDbParameters
        Protected ParamsPr As Spring.Data.Common.IDbParameters
        Protected Params370 As Spring.Data.Common.IDbParameters
        Protected ParamsE As Spring.Data.Common.IDbParameters

        ''' <summary>
        ''' Matching insert statements, also assigned in SaveBatch; only InsSql passes through
        ''' ConvertParameterString.
        ''' </summary>
        Protected InsSql As String
        Protected InsSqlPr As String
        Protected InsSql370 As String
        Protected InsSqlE As String


        Protected MustOverride Function CreateParameters() As Spring.Data.Common.IDbParameters
        Protected MustOverride Function CreateDA0659Parameters() As Spring.Data.Common.IDbParameters
        Protected MustOverride Function CreateDA0370Parameters() As Spring.Data.Common.IDbParameters
        Protected MustOverride Function CreatePRParameters() As Spring.Data.Common.IDbParameters

        Protected MustOverride Function InsertPrSQL() As String
        Protected MustOverride Function InsertSqlDA370() As String
        Protected MustOverride Function InsertSQLDA0659() As String
        Protected MustOverride Function InsertSQL() As String

        Sub New(sageModule As String)
            MyBase.New(sageModule)
        End Sub

        Protected Overridable Sub DeleteAuditTable(batchno As String)

            ' Single quotes are doubled so the batch number stays one SQL literal; Nothing is
            ' treated as an empty string.
            Dim deleteSQL As String = String.Format("delete from {0}  where batchno = '{1}'", AuditTableName, If(batchno, String.Empty).Replace("'", "''"))
            MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, deleteSQL)

        End Sub

        Protected Overridable Sub DeleteTable(batchno As String)

            Dim deleteSQL As String = String.Format("delete from {0}  where {1} = '{2}'", TableName, BatchNoField, If(batchno, String.Empty).Replace("'", "''"))
            MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, deleteSQL)

        End Sub

        Protected Overridable Sub DeleteProjectTable(batchno As String)

            ' The project table is touched only when the PR_INSTAL setting reads exactly "YES".
            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                Dim deleteSQL As String = String.Format("delete from {0}  where {1} = '{2}'", ProjectTable, "batch_num", If(batchno, String.Empty).Replace("'", "''"))
                MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, deleteSQL)
            End If

        End Sub

        Protected Overridable Sub DeleteDA0370Table(batchno As String)

            If ProjectConfig.DA0370 Then
                Dim deleteSQL As String = String.Format("delete from {0}  where {1} = '{2}'", DA0370Table, BatchNoField, If(batchno, String.Empty).Replace("'", "''"))
                MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, deleteSQL)
            End If

        End Sub

        Protected Overridable Sub DeleteDA0659Table(batchno As String)

            If ProjectConfig.DA0659 Then
                Dim deleteSQL As String = String.Format("delete from {0}  where {1} = '{2}'", DA0659Table, BatchNoField, If(batchno, String.Empty).Replace("'", "''"))
                MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, deleteSQL)
            End If

        End Sub

        ''' <summary>
        ''' Removes rows in the order audit, main, DA0370, project, DA0659; each optional table is
        ''' skipped when its setting is off.
        ''' </summary>
        Public Overridable Sub DeleteBatch(batchno As String) Implements IFinanceBatchDAO.DeleteBatch

            DeleteAuditTable(batchno)
            DeleteTable(batchno)
            DeleteDA0370Table(batchno)
            DeleteProjectTable(batchno)
            DeleteDA0659Table(batchno)


        End Sub

        Public Overridable Function Exist(batchno As String) As Boolean Implements IFinanceBatchDAO.Exist

            ' Nothing returns False without a query; the value is trimmed on both ends before
            ' matching, so " B1 " finds "B1".
            If batchno Is Nothing Then Return False

            Dim existSQL As String = String.Format("select count(*) from {0} where {1} = '{2}'", TableName, BatchNoField, batchno.Trim().Replace("'", "''"))
            Return CInt(MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, existSQL)) > 0

        End Function

        Public Overridable Function GetBatch(batchno As String) As FinancialBatchDTO Implements IFinanceBatchDAO.GetBatch

            Dim queryBuilder As FinanceBatchQueryBuilder = CreateGetDataQueryBuilder()
            ' A blank or Nothing batch number returns Nothing without any query.
            If String.IsNullOrWhiteSpace(batchno) Then Return Nothing
            queryBuilder.BatchNo = batchno
            Dim sql As String = queryBuilder.BuildGetQuery()
            Dim ds As DataSet = GetData(sql)
            If ds.Tables(0).Rows.Count <= 0 Then Return Nothing

            ' Batch header fields come from the first row only; every row, the first included,
            ' then yields one item.
            Dim finBatch As IFinancialBatch = BuildBatchDTO(ds.Tables(0).Rows(0))
            For Each row As DataRow In ds.Tables(0).Rows
                Dim items As IFinancialTransItem = BuildItemDTO(finBatch, row)
                ' Each row carries ten detail slots nl_codes01 to nl_codes10; Format(3, "00")
                ' gives "03", so slot 3 reads nl_codes03, and a null code skips that slot.
                For idx As Integer = 1 To 10
                    If row.Field(Of String)("nl_codes" & CStr(Format(idx, "00"))) Is Nothing Then
                        Continue For
                    End If
                    BuildDetailDTO(items, row, idx)
                Next
            Next

            Dim oFinancialBatch As FinancialBatchDTO
            ' The built batch must really be a FinancialBatchDTO; this narrowing assignment fails
            ' at runtime otherwise.
            oFinancialBatch = finBatch


            Return oFinancialBatch

        End Function

        Protected Overridable Function AuditDataExists(batchno As String) As Boolean

            ' batchno must not be Nothing, as Trim would throw; SaveBatch reaches this only after
            ' asserting BatchNo.
            Dim existSQL As String = String.Format("select count(*) from {0} where batchno = '{1}'", AuditTableName, batchno.Trim().Replace("'", "''"))
            Return CInt(MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, existSQL)) > 0

        End Function

        Public Overridable Sub SaveBatch(financialBatch As FinancialBatchDTO) Implements IFinanceBatchDAO.SaveBatch

            ' Throws for a Nothing batch number; a batch with no items returns before any
            ' parameter or audit work.
            AssertUtils.ArgumentNotNull(financialBatch.BatchNo, "financialBatch.BatchNo")
            If financialBatch.Items.Count = 0 Then Return

            ParamsBat = CreateParameters()
            ' Project parameters and SQL are built when PR_INSTAL reads true through GetBool,
            ' while ExecuteInsert and DeleteProjectTable test for the string "YES".
            If SageConfig.GetBool("PR_INSTAL") Then
                ParamsPr = CreatePRParameters()
            End If

            Params370 = CreateDA0370Parameters()
            ParamsE = CreateDA0659Parameters()

            InsSql = Me.ConvertParameterString(InsertSQL(), ParamsBat)
            If SageConfig.GetBool("PR_INSTAL") Then
                InsSqlPr = InsertPrSQL()
            End If
            InsSql370 = InsertSqlDA370()
            InsSqlE = InsertSQLDA0659()

            ' Audit data is written once per batch number, so saving further items into an
            ' existing batch does not add it again.
            If Not AuditDataExists(financialBatch.BatchNo) Then
                InsertAuditData(financialBatch)
            End If

            SetBatchParameters(financialBatch)

            ' lineNo and pageNo restart for every item; the item's parameters are set once, with
            ' page 1, before its details are added.
            For Each oItem As IFinancialTransItem In financialBatch.Items
                Dim lineNo As Integer = 0
                Dim pageNo As Integer = 1
                AddItemRecord(oItem, pageNo)
                SetItemParameters(oItem, pageNo)
                For Each finDetails As IFinancialTransDetail In oItem.Details

                    lineNo += 1
                    AddDetailRecords(finDetails, pageNo, lineNo)
                    SetDetailParameters(finDetails, pageNo, lineNo)

                    oItem.IsSaved = True

                    ' Each full page of ten lines is inserted at once; e.g. 23 details give
                    ' inserts for pages 1 and 2 here, leaving 3 lines on page 3.
                    If lineNo = 10 Then
                        oItem.IsSaved = True
                        ExecuteInsert(pageNo)
                        lineNo = 0
                        pageNo += 1
                    End If

                Next

                ' Continuing the example, page 3 is padded with 7 blank details and inserted; with
                ' exactly 10 or 20 details lineNo is already 0 and nothing more is written, and an
                ' item with no details writes no rows.
                Dim blankDetails As IFinancialTransDetail = CreateBlankDetail()
                If lineNo > 0 Then
                    While lineNo <= 9  'this will add empty detail lines until lineno = 10
                        lineNo += 1
                        AddDetailRecords(blankDetails, pageNo, lineNo)
                        SetDetailParameters(blankDetails, pageNo, lineNo)
                    End While
                    oItem.IsSaved = True
                    ExecuteInsert(pageNo)
                End If

            Next

        End Sub


        Protected Overridable Sub AddItemRecord(finDetails As FinancialTransItemDTO, pageNo As Integer)
        End Sub

        Protected Overridable Sub AddDetailRecords(finDetails As IFinancialTransDetail, pageNo As String, idx As Integer)
        End Sub

        ''' <summary>
        ''' Writes one page: the main insert always, then each optional table whose setting is on,
        ''' using the values the Set hooks last placed in each set.
        ''' </summary>
        Protected Overridable Sub ExecuteInsert(pageCnt As Integer)
            MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, InsSql, ParamsBat)
            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, InsSqlPr, ParamsPr)
            End If
            If ProjectConfig.DA0370 Then
                MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, InsSql370, Params370)
            End If
            If ProjectConfig.DA0659 Then
                MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, InsSqlE, ParamsE)
            End If
        End Sub

        ''' <summary>
        ''' Right-aligns the page number in six characters, so 3 becomes five spaces followed by
        ''' "3".
        ''' </summary>
        Protected Overridable Function FormatPageNo(pageNo As Integer) As String
            Return String.Format("{0,6}", pageNo)
        End Function

    End Class

    ''' <summary>
    ''' GetBatch sets BatchNo before calling BuildGetQuery, so BuildGetQuery can read it.
    ''' </summary>
    Public MustInherit Class FinanceBatchQueryBuilder
        Inherits Prilelia.IxleVo.Common.Data.SageQueryBuilder

        Public Property BatchNo As String

        Public MustOverride Function BuildGetQuery() As String
        Public MustOverride Function BuildGetExistingItem(accountNo As String, itemNo As String, excludeBatch As String) As String

    End Class

End Namespace
