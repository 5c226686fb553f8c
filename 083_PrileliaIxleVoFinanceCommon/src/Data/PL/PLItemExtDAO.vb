' Reads, inserts, checks and deletes the extension rows of the "plitemextm" table, keyed by
' supplier and item, and also provides PlSupplierDAO, which assembles suppliers with their
' contacts and notes. PLItemExtDAO maps one table row to and from an InvoiceExtraDTO that holds
' five InvoiceExtra groups, each with a description, analysis code, flag, number and date. GetData
' passes the first matching row to BuildDTO, while Insert binds one parameter per column and runs
' the statement from InsertSQL. PlSupplierDAO leaves querying to its base class and supplies the
' table names, query builders, row mapper and DB helper. Its GetData overloads and Delete also
' call the PLContactsDAO and PLNotesDAO properties, so both must be set before those methods run.
Imports System
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common.Data
Imports Spring.Data.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.Data.Account

Namespace Data.PL

#Region "DAO's"
    ''' <summary>
    ''' Each method builds its own parameter set with CreateDbParametersBuilder, and every table
    ''' name goes through the inherited FullTableName, so no state is carried between calls.
    ''' </summary>
    Public Class PLItemExtDAO
        Inherits SageBaseDAO
        Implements IPLItemExtDAO

        Protected [params] As IDbParameters

        Public Sub New()
            MyBase.New(SageModules.Plinv)
        End Sub

        Public Function DeleteForBatch(ByVal batch As String) As Boolean Implements IPLItemExtDAO.DeleteForBatch
            Return False
        End Function
        ''' <summary>
        ''' Returns a DTO for the supplier and item. When no row matches, it returns a new, empty
        ''' InvoiceExtraDTO rather than Nothing. A null supplier or item throws at TrimEnd before
        ''' any query runs. The Catch rethrows, so exceptions reach the caller with their original
        ''' stack.
        ''' </summary>
        Public Function GetData(ByVal supplier As String, ByVal item As String) As InvoiceExtraDTO Implements IPLItemExtDAO.GetData
            Try
                ' The keys are placed in the SQL text, not bound as parameters. Trailing spaces
                ' are trimmed and single quotes are doubled, so the item O'Neil 1 becomes the
                ' literal 'O''Neil 1'.
                Dim sqlQuery As String = "select * from " & FullTableName("plitemextm") & " where supplier='" & supplier.TrimEnd.Replace("'", "''") & "' and item='" & item.TrimEnd.Replace("'", "''") & "'"
                Dim dataset As System.Data.DataSet = MyBase.GetData(sqlQuery)
                Dim plitemext As New InvoiceExtraDTO
                ' When several rows match, only the first row returned is mapped and the rest are
                ' ignored.
                If dataset.Tables(0).Rows.Count > 0 Then
                    plitemext = BuildDTO(dataset.Tables(0).Rows(0))
                End If
                Return plitemext
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Builds a new DTO from one row. Every text column loses its trailing spaces, so
        ''' fixed-width padding does not reach callers. This code needs the new InvoiceExtraDTO to
        ''' already hold InvoiceExtra1 to InvoiceExtra5 objects, because it assigns into them
        ''' directly.
        ''' </summary>
        Private Function BuildDTO(ByVal row As System.Data.DataRow) As InvoiceExtraDTO
            Dim plitemext As New InvoiceExtraDTO
            With plitemext
                .Account = row.Item("supplier").ToString.TrimEnd
                .Item = row.Item("item").ToString.TrimEnd
                .PaymentReference = row.Item("payment_reference").ToString.TrimEnd
                ' Both branches are typed Date?, so a DBNull column yields Nothing and not
                ' Date.MinValue. The same pattern is used for the five extra_date columns below.
                .InvoiceReceivedDate = If(IsDBNull(row.Item("invoice_received_d")), CType(Nothing, Date?), CType(row.Item("invoice_received_d"), Date?))
                .InvoiceExtra1.ExtraDesc = row.Item("extra_desc01").ToString.TrimEnd
                .InvoiceExtra2.ExtraDesc = row.Item("extra_desc02").ToString.TrimEnd
                .InvoiceExtra3.ExtraDesc = row.Item("extra_desc03").ToString.TrimEnd
                .InvoiceExtra4.ExtraDesc = row.Item("extra_desc04").ToString.TrimEnd
                .InvoiceExtra5.ExtraDesc = row.Item("extra_desc05").ToString.TrimEnd
                .InvoiceExtra1.ExtraAnal = row.Item("extra_anal01").ToString.TrimEnd
                .InvoiceExtra2.ExtraAnal = row.Item("extra_anal02").ToString.TrimEnd
                .InvoiceExtra3.ExtraAnal = row.Item("extra_anal03").ToString.TrimEnd
                .InvoiceExtra4.ExtraAnal = row.Item("extra_anal04").ToString.TrimEnd
                .InvoiceExtra5.ExtraAnal = row.Item("extra_anal05").ToString.TrimEnd
                .InvoiceExtra1.ExtraFlag = row.Item("extra_flag01").ToString.TrimEnd
                .InvoiceExtra2.ExtraFlag = row.Item("extra_flag02").ToString.TrimEnd
                .InvoiceExtra3.ExtraFlag = row.Item("extra_flag03").ToString.TrimEnd
                .InvoiceExtra4.ExtraFlag = row.Item("extra_flag04").ToString.TrimEnd
                .InvoiceExtra5.ExtraFlag = row.Item("extra_flag05").ToString.TrimEnd
                .InvoiceExtra1.ExtraNumber = CType(row.Item("extra_num01"), Double?)
                .InvoiceExtra2.ExtraNumber = CType(row.Item("extra_num02"), Double?)
                .InvoiceExtra3.ExtraNumber = CType(row.Item("extra_num03"), Double?)
                .InvoiceExtra4.ExtraNumber = CType(row.Item("extra_num04"), Double?)
                .InvoiceExtra5.ExtraNumber = CType(row.Item("extra_num05"), Double?)
                .InvoiceExtra1.ExtraDate = If(IsDBNull(row.Item("extra_date01")), CType(Nothing, Date?), CType(row.Item("extra_date01"), Date?))
                .InvoiceExtra2.ExtraDate = If(IsDBNull(row.Item("extra_date02")), CType(Nothing, Date?), CType(row.Item("extra_date02"), Date?))
                .InvoiceExtra3.ExtraDate = If(IsDBNull(row.Item("extra_date03")), CType(Nothing, Date?), CType(row.Item("extra_date03"), Date?))
                .InvoiceExtra4.ExtraDate = If(IsDBNull(row.Item("extra_date04")), CType(Nothing, Date?), CType(row.Item("extra_date04"), Date?))
                .InvoiceExtra5.ExtraDate = If(IsDBNull(row.Item("extra_date05")), CType(Nothing, Date?), CType(row.Item("extra_date05"), Date?))
            End With
            Return plitemext
        End Function

        ''' <summary>
        ''' Adds exactly one parameter for each column in InsertSQL, under the same name, whichever
        ''' branch runs. Null text is stored as blank placeholders, missing dates as DBNull and
        ''' missing numbers as 0. PaymentReference, Item and Account have no null check before
        ''' TrimEnd, so each must be set or a NullReferenceException is thrown. No existing row is
        ''' checked for, and SupplierItemExist is the shown way to test for one.
        ''' </summary>
        Public Sub Insert(ByVal plitemext As InvoiceExtraDTO) Implements IPLItemExtDAO.Insert
            Dim sql As String
            Dim dbParameters As IDbParametersBuilder = CreateDbParametersBuilder()

            ' selection parameters
            With dbParameters
                ' An analysis code of Nothing is stored as ten spaces, not NULL. A set value loses
                ' its trailing spaces, so "AB  " is stored as "AB".
                If plitemext.InvoiceExtra1.ExtraAnal IsNot Nothing Then
                    .Create.Name("extra_anal01").Type(DbType.String).Value(plitemext.InvoiceExtra1.ExtraAnal.TrimEnd)
                Else
                    .Create.Name("extra_anal01").Type(DbType.String).Size(10).Value("          ")
                End If
                If plitemext.InvoiceExtra2.ExtraAnal IsNot Nothing Then
                    .Create.Name("extra_anal02").Type(DbType.String).Value(plitemext.InvoiceExtra2.ExtraAnal.TrimEnd)
                Else
                    .Create.Name("extra_anal02").Type(DbType.String).Value("          ")
                End If
                If plitemext.InvoiceExtra3.ExtraAnal IsNot Nothing Then
                    .Create.Name("extra_anal03").Type(DbType.String).Value(plitemext.InvoiceExtra3.ExtraAnal.TrimEnd)
                Else
                    .Create.Name("extra_anal03").Type(DbType.String).Value("          ")
                End If
                If plitemext.InvoiceExtra4.ExtraAnal IsNot Nothing Then
                    .Create.Name("extra_anal04").Type(DbType.String).Value(plitemext.InvoiceExtra4.ExtraAnal.TrimEnd)
                Else
                    .Create.Name("extra_anal04").Type(DbType.String).Value("          ")
                End If
                If plitemext.InvoiceExtra5.ExtraAnal IsNot Nothing Then
                    .Create.Name("extra_anal05").Type(DbType.String).Value(plitemext.InvoiceExtra5.ExtraAnal.TrimEnd)
                Else
                    .Create.Name("extra_anal05").Type(DbType.String).Value("          ")
                End If
                ' A missing date still adds the parameter, with a null value, so that every @name in
                ' InsertSQL has a matching parameter.
                If plitemext.InvoiceExtra1.ExtraDate.HasValue Then
                    .Create.Name("extra_date01").Type(DbType.Date).Value(plitemext.InvoiceExtra1.ExtraDate)
                Else
                    .Create.Name("extra_date01").Type(DbType.Date).Value(DBNull.Value)
                End If
                If plitemext.InvoiceExtra2.ExtraDate.HasValue Then
                    .Create.Name("extra_date02").Type(DbType.Date).Value(plitemext.InvoiceExtra2.ExtraDate)
                Else
                    .Create.Name("extra_date02").Type(DbType.Date).Value(DBNull.Value)
                End If
                If plitemext.InvoiceExtra3.ExtraDate.HasValue Then
                    .Create.Name("extra_date03").Type(DbType.Date).Value(plitemext.InvoiceExtra3.ExtraDate)
                Else
                    .Create.Name("extra_date03").Type(DbType.Date).Value(DBNull.Value)
                End If
                If plitemext.InvoiceExtra4.ExtraDate.HasValue Then
                    .Create.Name("extra_date04").Type(DbType.Date).Value(plitemext.InvoiceExtra4.ExtraDate)
                Else
                    .Create.Name("extra_date04").Type(DbType.Date).Value(DBNull.Value)
                End If
                If plitemext.InvoiceExtra5.ExtraDate.HasValue Then
                    .Create.Name("extra_date05").Type(DbType.Date).Value(plitemext.InvoiceExtra5.ExtraDate)
                Else
                    .Create.Name("extra_date05").Type(DbType.Date).Value(DBNull.Value)
                End If
                ' A description of Nothing is stored as one space rather than NULL, so reading it
                ' back through BuildDTO gives an empty string after TrimEnd.
                If plitemext.InvoiceExtra1.ExtraDesc IsNot Nothing Then
                    .Create.Name("extra_desc01").Type(DbType.String).Value(plitemext.InvoiceExtra1.ExtraDesc.TrimEnd)
                Else
                    .Create.Name("extra_desc01").Type(DbType.String).Value(" ")
                End If
                If plitemext.InvoiceExtra2.ExtraDesc IsNot Nothing Then
                    .Create.Name("extra_desc02").Type(DbType.String).Value(plitemext.InvoiceExtra2.ExtraDesc.TrimEnd)
                Else
                    .Create.Name("extra_desc02").Type(DbType.String).Value(" ")
                End If
                If plitemext.InvoiceExtra3.ExtraDesc IsNot Nothing Then
                    .Create.Name("extra_desc03").Type(DbType.String).Value(plitemext.InvoiceExtra3.ExtraDesc.TrimEnd)
                Else
                    .Create.Name("extra_desc03").Type(DbType.String).Value(" ")
                End If
                If plitemext.InvoiceExtra4.ExtraDesc IsNot Nothing Then
                    .Create.Name("extra_desc04").Type(DbType.String).Value(plitemext.InvoiceExtra4.ExtraDesc.TrimEnd)
                Else
                    .Create.Name("extra_desc04").Type(DbType.String).Value(" ")
                End If
                If plitemext.InvoiceExtra5.ExtraDesc IsNot Nothing Then
                    .Create.Name("extra_desc05").Type(DbType.String).Value(plitemext.InvoiceExtra5.ExtraDesc.TrimEnd)
                Else
                    .Create.Name("extra_desc05").Type(DbType.String).Value(" ")
                End If
                ' Flags follow the same rule as descriptions: Nothing becomes a single space, and
                ' a set value is trimmed on the right.
                If plitemext.InvoiceExtra1.ExtraFlag IsNot Nothing Then
                    .Create.Name("extra_flag01").Type(DbType.String).Value(plitemext.InvoiceExtra1.ExtraFlag.TrimEnd)
                Else
                    .Create.Name("extra_flag01").Type(DbType.String).Value(" ")
                End If
                If plitemext.InvoiceExtra2.ExtraFlag IsNot Nothing Then
                    .Create.Name("extra_flag02").Type(DbType.String).Value(plitemext.InvoiceExtra2.ExtraFlag.TrimEnd)
                Else
                    .Create.Name("extra_flag02").Type(DbType.String).Value(" ")
                End If
                If plitemext.InvoiceExtra3.ExtraFlag IsNot Nothing Then
                    .Create.Name("extra_flag03").Type(DbType.String).Value(plitemext.InvoiceExtra3.ExtraFlag.TrimEnd)
                Else
                    .Create.Name("extra_flag03").Type(DbType.String).Value(" ")
                End If
                If plitemext.InvoiceExtra4.ExtraFlag IsNot Nothing Then
                    .Create.Name("extra_flag04").Type(DbType.String).Value(plitemext.InvoiceExtra4.ExtraFlag.TrimEnd)
                Else
                    .Create.Name("extra_flag04").Type(DbType.String).Value(" ")
                End If
                If plitemext.InvoiceExtra5.ExtraFlag IsNot Nothing Then
                    .Create.Name("extra_flag05").Type(DbType.String).Value(plitemext.InvoiceExtra5.ExtraFlag.TrimEnd)
                Else
                    .Create.Name("extra_flag05").Type(DbType.String).Value(" ")
                End If
                ' GetValueOrDefault turns a missing number into 0.0. A DTO saved with ExtraNumber
                ' Nothing therefore reads back as 0, not Nothing.
                .Create.Name("extra_num01").Type(DbType.Double).Value(plitemext.InvoiceExtra1.ExtraNumber.GetValueOrDefault)
                .Create.Name("extra_num02").Type(DbType.Double).Value(plitemext.InvoiceExtra2.ExtraNumber.GetValueOrDefault)
                .Create.Name("extra_num03").Type(DbType.Double).Value(plitemext.InvoiceExtra3.ExtraNumber.GetValueOrDefault)
                .Create.Name("extra_num04").Type(DbType.Double).Value(plitemext.InvoiceExtra4.ExtraNumber.GetValueOrDefault)
                .Create.Name("extra_num05").Type(DbType.Double).Value(plitemext.InvoiceExtra5.ExtraNumber.GetValueOrDefault)
                ' The received date follows the same null rule as the extra dates: no value is
                ' sent as DBNull.
                If plitemext.InvoiceReceivedDate.HasValue Then
                    .Create.Name("invoice_received_d").Type(DbType.Date).Value(plitemext.InvoiceReceivedDate)
                Else
                    .Create.Name("invoice_received_d").Type(DbType.Date).Value(DBNull.Value)
                End If
                ' These three key columns are trimmed with no null check. supplier and item are
                ' the columns that GetData and SupplierItemExist search on.
                .Create.Name("payment_reference").Type(DbType.String).Value(plitemext.PaymentReference.TrimEnd)
                .Create.Name("item").Type(DbType.String).Value(plitemext.Item.TrimEnd)
                .Create.Name("supplier").Type(DbType.String).Value(plitemext.Account.TrimEnd)
            End With

            ' The parameters above are created in the same order as the columns and @names in
            ' InsertSQL. Adding a column means adding to both lists in step.
            sql = InsertSQL()

            ' execute query
            AdoTemplate.ExecuteScalar(System.Data.CommandType.Text, sql, dbParameters.GetParameters)

        End Sub
        Private Function InsertSQL() As String
            Dim sql As String
            sql = _
                "INSERT INTO " & FullTableName("plitemextm") & " " & _
                "( extra_anal01,extra_anal02,extra_anal03,extra_anal04,extra_anal05,extra_date01,extra_date02,extra_date03,extra_date04,extra_date05,extra_desc01,extra_desc02,extra_desc03,extra_desc04,extra_desc05,extra_flag01,extra_flag02,extra_flag03,extra_flag04,extra_flag05,extra_num01,extra_num02,extra_num03,extra_num04,extra_num05,invoice_received_d,payment_reference,item,supplier) " & _
                "VALUES " & _
                "( @extra_anal01,@extra_anal02,@extra_anal03,@extra_anal04,@extra_anal05,@extra_date01,@extra_date02,@extra_date03,@extra_date04,@extra_date05,@extra_desc01,@extra_desc02,@extra_desc03,@extra_desc04,@extra_desc05,@extra_flag01,@extra_flag02,@extra_flag03,@extra_flag04,@extra_flag05,@extra_num01,@extra_num02,@extra_num03,@extra_num04,@extra_num05,@invoice_received_d,@payment_reference,@item,@supplier)"

            Return sql
        End Function

        ''' <summary>
        ''' Counts the supplier's rows where either item (useItemNo True) or payment_reference
        ''' (useItemNo False) equals the value passed as item, and returns True when the count is
        ''' above zero. For example, ("S1 ", "REF9", False) checks supplier 'S1' and
        ''' payment_reference 'REF9'.
        ''' </summary>
        Public Function SupplierItemExist(ByVal supplier As String, ByVal item As String, ByVal useItemNo As Boolean) As Boolean Implements IPLItemExtDAO.SupplierItemExist
            Try
                Dim dbParameters As IDbParametersBuilder = CreateDbParametersBuilder()
                dbParameters.Create.Name("supplier").Type(DbType.String).Value(supplier.TrimEnd)
                dbParameters.Create.Name("item").Type(DbType.String).Value(item.TrimEnd)
                ' Only the column name changes between the two cases; the same @item parameter is
                ' bound for both, so the value itself never enters the SQL text.
                Dim sqlQuery As String = "select count(*) from " & FullTableName("plitemextm") & " where supplier=@supplier and " & If(useItemNo, " item = ", "payment_reference = ") & "@item"
                ' The count comes back as an object and CInt converts it. A count of 1 or more
                ' gives True.
                Return (CInt(AdoTemplate.ExecuteScalar(System.Data.CommandType.Text, sqlQuery, dbParameters.GetParameters)) > 0)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Deletes every extension row whose item appears on any "plinvm" row of the given batch.
        ''' The match is on item alone, not on supplier. A batch of Nothing is bound as an empty
        ''' string. The method returns True once the statement runs, and errors are rethrown, so it
        ''' does not return False.
        ''' </summary>
        Public Function Delete(ByVal batchno As String) As Boolean Implements IPLItemExtDAO.Delete
            Try
                Dim dbParameters As IDbParametersBuilder = CreateDbParametersBuilder()
                dbParameters.Create.Name("batch").Type(DbType.String).Value(If(batchno, String.Empty))
                ' The subquery gathers the batch's item numbers first, so the delete covers all of
                ' them in one statement.
                Dim sqlQuery As String = String.Format("delete from {0} where item in (select distinct item from {1} where batch=@batch)", FullTableName("plitemextm"), FullTableName("plinvm"))
                AdoTemplate.ExecuteScalar(System.Data.CommandType.Text, sqlQuery, dbParameters.GetParameters)
                Return True
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class


#End Region

    ''' <summary>
    ''' Supplier master data access. Querying, browsing and existence checks run in the base class
    ''' through the builders, mapper and helper this class creates. The master table is "plsuppm",
    ''' with "plsuppem" and "plsuppgm" as further per-supplier tables.
    ''' </summary>
    Public Class PlSupplierDAO
        Inherits AccountBaseDAO(Of SupplierDTO)
        Implements ISupplierDAO

        Public Sub New()
            MyBase.New(SageModules.Plinv)
        End Sub

        ''' <summary>
        ''' Set from outside. The NotesDAO and ContactsDAO overrides return these values, so they
        ''' must be assigned before GetData or Delete is called.
        ''' </summary>
        Public Property PLNotesDAO() As DAO.INotesBaseDAO

        Public Property PLContactsDAO() As DAO.IContactsBaseDAO

        Protected Overrides ReadOnly Property MasterTableName() As String
            Get
                Return Me.FullTableName("plsuppm")
            End Get
        End Property

        Protected Overrides ReadOnly Property ContactsDAO() As DAO.IContactsBaseDAO
            Get
                Return Me.PLContactsDAO
            End Get
        End Property

        Protected Overrides ReadOnly Property NotesDAO() As DAO.INotesBaseDAO
            Get
                Return Me.PLNotesDAO
            End Get
        End Property

        Protected Property Params As Spring.Data.Common.DbParameters

        Protected Property ParamsEC As Spring.Data.Common.DbParameters

        Protected Property ParamsTR As Spring.Data.Common.DbParameters

        Protected Property InsSql As String

        Protected Property InsSqlEC As String

        Protected Property InsSqlTR As String

        ''' <summary>
        ''' Used by Delete to remove the supplier's rows from "plsuppem".
        ''' </summary>
        Protected ReadOnly Property TableNameEC() As String
            Get
                Return Me.FullTableName("plsuppem")
            End Get
        End Property

        ''' <summary>
        ''' Used by Delete only when ProjectConfig.DA0370 is set.
        ''' </summary>
        Protected ReadOnly Property TableNameTR() As String
            Get
                Return Me.FullTableName("plsuppgm")
            End Get
        End Property

        ''' <summary>
        ''' Removes the supplier from the master table and "plsuppem". When DA0370 is set, it also
        ''' removes them from "plsuppgm", then removes their notes and contacts. Each step is a
        ''' separate call, so if one throws, the steps after it do not run and the earlier deletions
        ''' stay done.
        ''' </summary>
        Public Overrides Sub Delete(ByVal code As String)
            Dim sqlQuery As String = String.Concat("delete ", Me.MasterTableName, " where supplier = @supplier")
            Me.AdoTemplate.ExecuteScalar(CommandType.Text, sqlQuery, "supplier", DbType.String, 8, code)
            sqlQuery = String.Concat("delete ", Me.TableNameEC, " where supplier = @supplier")
            Me.AdoTemplate.ExecuteScalar(CommandType.Text, sqlQuery, "supplier", DbType.String, 8, code)
            ' The same DA0370 setting switches UseDA0370 on the query builder in
            ' CreateQueryBuilder, so reads and deletes agree on whether "plsuppgm" is involved.
            If Me.ProjectConfig.DA0370 Then
                sqlQuery = String.Concat("delete ", Me.TableNameTR, " where supplier = @supplier")
                Me.AdoTemplate.ExecuteScalar(CommandType.Text, sqlQuery, "supplier", DbType.String, 8, code)
            End If
            Me.NotesDAO.Delete(code)
            Me.ContactsDAO.Delete(code)
        End Sub

        <Prilelia.API.Framework.Cache.CacheResultsByParameter("SageMasterCompanyCache", True)>
        Public Overrides Function GetData(ByVal supplier As String) As SupplierDTO
            ' When the base lookup returns Nothing, it is returned as is, and contacts and notes
            ' are only fetched for a supplier that was found.
            Dim supp As SupplierDTO = MyBase.GetData(supplier)
            If supp IsNot Nothing Then
                supp.Contacts = Me.ContactsDAO.GetData(supp.AccountCode)
                supp.Notes = Me.NotesDAO.GetData(supp.AccountCode)
            End If
            Return supp
        End Function

#Region "Create Query"

        Protected Overrides Function CreateQueryBuilder() As MasterDataExtQueryBuilderBase
            Dim builder = MyBase.CreateQueryBuilder(Of SupplierQueryBuilder)()
            ' The builder is told whether DA0370 applies before the base class uses it.
            builder.UseDA0370 = Me.ProjectConfig.DA0370
            Return builder
        End Function

        Protected Overrides Function CreateBrowseQueryBuilder() As MasterDataQueryBuilderBase
            Return MyBase.CreateQueryBuilder(Of SupplierBrowseQueryBuilder)
        End Function
        Protected Overrides Function CreateExistsQueryBuilder() As MasterDataExistsQueryBuilderBase
            Return MyBase.CreateQueryBuilder(Of SupplierExistQueryBuilder)
        End Function

#End Region

#Region "Map Data from DataReader"

        Protected Overrides Function CreateBrowseMapper() As Spring.Data.Generic.IRowMapper(Of Types.Account.AccountDownloadDTO)
            Return New Prilelia.IxleVo.Finance.Common.Data.Account.AccountDownloadMapper
        End Function

#End Region

        ''' <summary>
        ''' Loads the suppliers for the keys through the base class, then makes one contacts call
        ''' and one notes call for each supplier. For example, 10 suppliers found means 20 further
        ''' DAO calls. ToList returns a new list.
        ''' </summary>
        Public Overrides Function GetData(keyList As List(Of String)) As IEnumerable(Of SupplierDTO)
            Dim supplierList As IList(Of SupplierDTO) = MyBase.GetData(keyList)

            For Each supp In supplierList
                supp.Contacts = Me.ContactsDAO.GetData(supp.AccountCode)
                supp.Notes = Me.NotesDAO.GetData(supp.AccountCode)
            Next

            Return supplierList.ToList()
        End Function

        Protected Overrides Function CreateDBHelper() As MasterDBHelper(Of SupplierDTO)
            Return New SupplierDBHelper
        End Function
    End Class

End Namespace
