' Reads, deletes and maps customer master records that are spread over a main table and several
' extension tables, all keyed by the customer code. CustomerDAO gives the generic base its query
' builders, row mappers and helper. It then runs PopulateAdditionalData over every fetched result
' before returning it. CustomerDBHelper states which DTO property maps to which column in which
' table, and how the update WHERE clause is formed. ProjectConfig.DA0370 is read in several places
' and decides whether slcustgm is joined, read, deleted and fully updated, or only bound in
' InsertOnly mode.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports Spring.Data.Common
Imports Prilelia.Logging
Imports Prilelia.API
Imports Prilelia.API.Common
Imports Prilelia.IxleVo
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.DAO
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.Account
Imports Prilelia.IxleVo.Finance.Types.DTO
Imports Prilelia.IxleVo.Finance.Types

Namespace Data.SL
    ''' <summary>
    ''' The notes and contacts DAOs are injected through SLNotesDAO and SLContactsDAO. The
    ''' overriding NotesDAO and ContactsDAO properties pass them to the base, so both return Nothing
    ''' until the injected properties are set.
    ''' </summary>
    Public Class CustomerDAO
        Inherits AccountBaseDAO(Of CustomerDTO)
        Implements ICustomerDAO


#Region "Inject crap"

        Public Property SLNotesDAO As INotesBaseDAO
        Public Property SLContactsDAO As IContactsBaseDAO

#End Region


        Protected Property Params As DbParameters
        Protected Property ParamsPM As DbParameters
        Protected Property ParamsEUM As DbParameters
        Protected Property ParamsEM As DbParameters
        Protected Property ParamsGM As DbParameters

        Protected Property InsSql As String
        Protected Property InsSqlPM As String
        Protected Property InsSqlEUM As String
        Protected Property InsSqlEM As String
        Protected Property InsSqlGM As String


        Sub New()
            MyBase.New(SageModules.AR)
        End Sub


        Protected Overrides ReadOnly Property ContactsDAO As IContactsBaseDAO
            Get
                Return SLContactsDAO
            End Get
        End Property

        Protected Overrides ReadOnly Property NotesDAO As INotesBaseDAO
            Get
                Return Me.SLNotesDAO
            End Get
        End Property

#Region "DBKey property names for UNIX compatibility"

        ''' <summary>
        ''' Every table name goes through FullTableName, so the DELETE statements here use the same
        ''' qualified name the base builds for each table.
        ''' </summary>
        Protected Overrides ReadOnly Property MasterTableName() As String
            Get
                Return FullTableName("slcustm")
            End Get
        End Property

        Protected ReadOnly Property TableNamePM() As String
            Get
                Return FullTableName("slcustpm")
            End Get
        End Property

        Protected ReadOnly Property TableNameEUM() As String
            Get
                Return FullTableName("slcusteum")
            End Get
        End Property

        Protected ReadOnly Property TableNameEM() As String
            Get
                Return FullTableName("slcustem")
            End Get
        End Property

        Protected ReadOnly Property TableNameGM() As String
            Get
                Return FullTableName("slcustgm")
            End Get
        End Property

        Protected ReadOnly Property TableNameCONTACT() As String
            Get
                Return FullTableName("slcontm")
            End Get
        End Property

        Protected ReadOnly Property TableNameNOTE() As String
            Get
                Return FullTableName("slctxtm")
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Removes a customer with one DELETE per table: master, PM, EUM, EM, GM only when
        ''' ProjectConfig.DA0370 is on, contacts, then notes. Every parameter is a String of size 8,
        ''' matching KeyColumnLength in CustomerQueryBuilder. ExecuteScalar only runs each statement
        ''' and its result is ignored. The statements are issued one at a time, so if one throws,
        ''' the tables already handled stay cleared unless the caller wraps the call in a
        ''' transaction.
        ''' </summary>
        Public Overrides Sub Delete(ByVal code As String)

            Dim CMD = "delete " & MasterTableName & " where customer = @customer"
            MyBase.AdoTemplate.ExecuteScalar(System.Data.CommandType.Text,
                                             CMD,
                                             "customer", DbType.String, 8, code)

            CMD = "delete " & TableNamePM & " where customer = @customer"
            MyBase.AdoTemplate.ExecuteScalar(System.Data.CommandType.Text,
                                             CMD,
                                             "customer", DbType.String, 8, code)

            CMD = "delete " & TableNameEUM & " where customer = @customer"
            MyBase.AdoTemplate.ExecuteScalar(System.Data.CommandType.Text,
                                             CMD,
                                             "customer", DbType.String, 8, code)

            CMD = "delete " & TableNameEM & " where customer = @customer"
            MyBase.AdoTemplate.ExecuteScalar(System.Data.CommandType.Text,
                                             CMD,
                                             "customer", DbType.String, 8, code)

            ' Mirrors the GM join and vat_register column in CustomerQueryBuilder: slcustgm is
            ' touched only when the flag is on.
            If ProjectConfig.DA0370 Then

                CMD = "delete " & TableNameGM & " where customer = @customer"
                MyBase.AdoTemplate.ExecuteScalar(System.Data.CommandType.Text,
                                                 CMD,
                                                 "customer", DbType.String, 8, code)
            End If

            CMD = "delete " & TableNameCONTACT & " where customer = @customer"
            MyBase.AdoTemplate.ExecuteScalar(System.Data.CommandType.Text,
                                             CMD,
                                             "customer", DbType.String, 8, code)

            ' The notes table is keyed by account_code, not customer, the same rule
            ' UpdateWhereCondition follows.
            CMD = "delete " & TableNameNOTE & " where account_code = @account_code"
            MyBase.AdoTemplate.ExecuteScalar(System.Data.CommandType.Text,
                                             CMD,
                                             "account_code", DbType.String, 8, code)
        End Sub

        ''' <summary>
        ''' The flag must be copied into the builder here; otherwise UseDA0370 keeps its default of
        ''' False and the GM join and vat_register column are left out of the query.
        ''' </summary>
        Protected Overrides Function CreateQueryBuilder() As MasterDataExtQueryBuilderBase
            Dim qb = MyBase.CreateQueryBuilder(Of CustomerQueryBuilder)()
            qb.UseDA0370 = ProjectConfig.DA0370
            Return qb
        End Function

        Protected Overrides Function CreateBrowseQueryBuilder() As MasterDataQueryBuilderBase
            Return MyBase.CreateQueryBuilder(Of CustomerBrowseQueryBuilder)()
        End Function

        Protected Overrides Function CreateExistsQueryBuilder() As MasterDataExistsQueryBuilderBase
            Return MyBase.CreateQueryBuilder(Of CustomerExistQueryBuilder)()
        End Function

        ''' <summary>
        ''' The mapper is handed the DB helper, whose bindings link CustomerDTO properties to column
        ''' names.
        ''' </summary>
        Protected Overrides Function CreateMapper() As Spring.Data.Generic.IRowMapper(Of CustomerDTO)
            Return New DTOMapper(Of CustomerDTO)(GetDBHelper)
        End Function

        ''' <summary>
        ''' Browse rows map to AccountDownloadDTO, matching the short column list of
        ''' CustomerBrowseQueryBuilder.
        ''' </summary>
        Protected Overrides Function CreateBrowseMapper() As Spring.Data.Generic.IRowMapper(Of AccountDownloadDTO)
            Return New AccountDownloadMapper()
        End Function

        ''' <summary>
        ''' Loads every customer through the base, then fills additional data for the whole list in
        ''' one call; ToList hands the caller a new list object.
        ''' </summary>
        Public Overrides Function GetData() As IEnumerable(Of CustomerDTO)


            '1) Get basic DTO
            Dim CustomerList As Collections.Generic.IList(Of CustomerDTO) = MyBase.GetData()

            '2) Add Additional Data
            PopulateAdditionalData(CustomerList)

            Return CustomerList.ToList()

        End Function

        ''' <summary>
        ''' Each subset produced by keyList.Split(500) goes to the base as its own query. The
        ''' results are appended in subset order, and PopulateAdditionalData then runs once over the
        ''' combined list rather than once per subset.
        ''' </summary>
        Public Overrides Function GetData(ByVal keyList As List(Of String)) As IEnumerable(Of CustomerDTO) Implements ICustomerDAO.GetData
            Dim CustomerList As New List(Of CustomerDTO)
            For Each keyListSubset In keyList.Split(500)
                CustomerList.AddRange(MyBase.GetData(keyListSubset))
            Next

            PopulateAdditionalData(CustomerList)

            Return CustomerList.ToList()
        End Function

        ''' <summary>
        ''' Wraps the single DTO in a one-item list so it goes through the same
        ''' PopulateAdditionalData path as the list overloads. The instance returned is the one that
        ''' was passed in.
        ''' </summary>
        Public Overrides Function GetData(ByVal code As String) _
            As CustomerDTO Implements ICustomerDAO.GetData

            '1) Get basic DTO
            Dim mydto As CustomerDTO = MyBase.GetData(code)

            '2) Add Additional Data
            PopulateAdditionalData({mydto}.ToList)

            Return mydto

        End Function

        Protected Sub UpdateNotes(ByVal accountCode As String, ByVal notes As List(Of NotesDTO))

        End Sub

        ''' <summary>
        ''' Reads the currency column for one customer. The code is trimmed of trailing spaces
        ''' before binding, so "ABC     " is sent as "ABC". When no row matches, the result is
        ''' String.Empty. A database NULL also comes back empty, because DBNull.ToString returns an
        ''' empty string.
        ''' </summary>
        Public Function GetCurrencyForCustomer(customer As String) As String Implements ICustomerDAO.GetCurrencyForCustomer
            Dim currency As String

            Dim commandText = "select currency from " & MasterTableName & " where customer = @customer"

            Dim parameters As IDbParameters = AdoTemplate.CreateDbParameters()
            parameters.AddWithValue("customer", customer.TrimEnd())

            Dim dS = AdoTemplate.ClassicAdoTemplate.DataSetCreate(CommandType.Text, commandText, parameters)

            If dS.Tables(0).Rows.Count > 0 Then
                currency = dS.Tables(0).Rows(0).Item(0).ToString
            Else
                currency = String.Empty
            End If

            Return currency

        End Function

        ''' <summary>
        ''' Supplies the helper that holds the DTO-to-table bindings defined below.
        ''' </summary>
        Protected Overrides Function CreateDBHelper() As MasterDBHelper(Of CustomerDTO)
            Return New CustomerDBHelper()
        End Function

    End Class

    ''' <summary>
    ''' Describes how a CustomerDTO is written across the master and extension tables. It holds one
    ''' binding group per table, fixed extra parameters for columns with no DTO property, and the
    ''' WHERE clause used on update.
    ''' </summary>
    Public Class CustomerDBHelper
        Inherits AccountDBHelper(Of CustomerDTO)

#Region "DBKey names for UNIX compatibility"

        ''' <summary>
        ''' UpdateWhereCondition compares incoming table names with TableNameNOTE as plain strings,
        ''' so these names must produce the same text as the ones the base passes in.
        ''' </summary>
        Protected ReadOnly Property MasterTableName() As String
            Get
                Return FullTableName("slcustm")
            End Get
        End Property

        Protected ReadOnly Property TableNamePM() As String
            Get
                Return FullTableName("slcustpm")
            End Get
        End Property

        Protected ReadOnly Property TableNameEUM() As String
            Get
                Return FullTableName("slcusteum")
            End Get
        End Property

        Protected ReadOnly Property TableNameEM() As String
            Get
                Return FullTableName("slcustem")
            End Get
        End Property

        Protected ReadOnly Property TableNameGM() As String
            Get
                Return FullTableName("slcustgm")
            End Get
        End Property

        Protected ReadOnly Property TableNameNOTE() As String
            Get
                Return FullTableName("slctxtm")
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Registers one binding group per table. The GM group is always added, but the table's
        ''' special property is All only when ProjectConfig.DA0370 is on and InsertOnly otherwise.
        ''' </summary>
        Protected Overrides Function CreateDTOToDBBindings() As DTOToDBBindings
            Dim DBBindings = New DTOToDBBindings()

            DBBindings.AddForGroup(MasterTableName, _
                                   CreateBaseTableBindings())

            DBBindings.AddForGroup(TableNamePM,
                                   CreateCustomerPMDTOToDBBinding())

            DBBindings.AddForGroup(TableNameEUM,
                                   CreateCustomerEUMDTOToDBBinding())

            DBBindings.AddForGroup(TableNameEM,
                                   CreateCustomerEMDTOToDBBinding())

            DBBindings.AddForGroup(TableNameGM,
                                   CreateCustomerGMDTOToDBBinding())

            ' The same flag test is applied to the single VATRegister binding in
            ' CreateCustomerGMDTOToDBBinding, and the two settings should agree.
            DBBindings.SpecialTableProperties.Add(TableNameGM,
                                                  If(ProjectConfig.DA0370, DTOBindingMode.All, DTOBindingMode.InsertOnly))

            Return DBBindings

        End Function

        ''' <summary>
        ''' Builds a literal WHERE clause from the DTO's AccountCode. Trailing spaces are trimmed
        ''' and each single quote is doubled, so "AB'C  " becomes 'AB''C'. The notes table is
        ''' matched on account_code; every other table is matched on customer.
        ''' </summary>
        Protected Overrides Function UpdateWhereCondition(ByVal tableName As String, ByVal masterTableDTO As CustomerDTO, ByVal paramsForChanges As Prilelia.IxleVo.Common.Data.MasterTablesUpdateResults) As String
            Dim whereCondition As String

            If tableName = TableNameNOTE Then
                whereCondition = " where account_code = '" & masterTableDTO.AccountCode.TrimEnd().Replace("'", "''") & "'"
            Else
                whereCondition = " where customer = '" & masterTableDTO.AccountCode.TrimEnd().Replace("'", "''") & "'"
            End If

            Return whereCondition
        End Function

        ''' <summary>
        ''' Extends the base account bindings with the customer master columns. The first argument
        ''' is the DTO property path, and nested paths such as AnalysisCodes.Code4 are allowed. The
        ''' second argument is the column name and must match the database spelling exactly.
        ''' </summary>
        Protected Overrides Function CreateBaseTableBindings() As DTOToDBBindings
            Dim DBBindings = MyBase.CreateBaseTableBindings()

            With DBBindings
                ' AccountCode is bound to customer, and the four extension table names are passed
                ' as well, so the key column is bound for those tables too. That shared key is
                ' what keeps their rows linked.
                .Add("AccountCode", "customer", TableNamePM, TableNameEUM, TableNameEM, TableNameGM)
                .Add("Shipper1", "shipper_code1")
                .Add("Shipper2", "shipper_code2")
                .Add("Shipper3", "shipper_code3")
                .Add("CreditCategory", "credit_category")
                .Add("DiscountCode", "cust_disc_code")
                .Add("CurrencyCode", "currency")
                .Add("Territory", "territory")
                .Add("IndustrialClass", "class")
                .Add("Region", "region")
                .Add("InvoiceCustomer", "invoice_customer")
                .Add("StatementCustomer", "statement_customer")
                .Add("GroupCustomer", "group_customer")
                .Add("LastInvoice", "date_last_issue")
                .Add("AnalysisCodes.Code4", "analysis_codes4")
                .Add("AnalysisCodes.Code5", "analysis_codes5")
                .Add("AnalysisCodes.Code6", "analysis_code_6")
                .Add("ReminderCategory", "reminder_cat")
                .Add("SettlementCategory", "settlement_code")
                .Add("PriceList", "price_list")
                .Add("BalanceBroughtForward", "balance_fwd")
                .Add("CreditLimit", "credit_limit")
                .Add("YTDCost", "ytd_cost_of_sales")
                .Add("OrderBalance", "order_balance")
                .Add("SalesGLCategory", "sales_nl_cat")
                .Add("SpecialPrice", "special_price")
                .Add("DirectDebit", "direct_debit")
                .Add("ProduceInvoices", "invoices_printed")
                .Add("ConsolidatedInvoiceMethod", "consolidated_inv")
                .Add("CommentOnlyInvoices", "comment_only_inv")
                .Add("BankAccountNo", "bank_account_no")
                .Add("SortCode", "bank_sort_code")
                .Add("BankName", "bank_name")
                .Add("BankAddress1", "bank_address1")
                .Add("BankAddress2", "bank_address2")
                .Add("BankAddress3", "bank_address3")
                .Add("BankAddress4", "bank_address4")
                .Add("ProduceStatements", "produce_statements")
                .Add("EDICustomer", "edi_customer")
                .Add("VATType", "vat_type")
                .Add("Language", "lang")
                .Add("DeliveryMethod", "delivery_method")
                .Add("Carrier", "carrier")
                .Add("VatRegistrationNumber", "vat_reg_number")
                .Add("ExemptionNumber", "vat_exe_number")
                .Add("BankBranch", "bank_branch_code")
                .Add("Fax", "fax")
                .Add("Telex", "telex")
                .Add("Website", "btx")
                .Add("ControlDigit", "control_digit")
                .Add("PayerReference", "payer")
                .Add("Responsibility", "responsibility")
                .Add("DespatchHeld", "despatch_held")
                .Add("Controller", "credit_controller")
                .Add("ReminderLetters", "reminder_letters")
                .Add("SeverityDays1", "severity_days1")
                .Add("SeverityDays2", "severity_days2")
                .Add("SeverityDays3", "severity_days3")
                .Add("SeverityDays4", "severity_days4")
                .Add("SeverityDays5", "severity_days5")
                .Add("SeverityDays6", "severity_days6")
                .Add("DeliveryReason", "delivery_reason")
                .Add("ShippingNoteRequired", "shipping_note_ind")
                .Add("AccountType", "account_type")
                .Add("AdministrationFee", "admin_fee")
                .Add("InterestRate", "intrest_rate")


            End With

            Return DBBindings
        End Function

        ''' <summary>
        ''' Adds columns that have no DTO property, each set to an empty string: sett_days_code on
        ''' the master table, spare on EM and print_basecurr on EUM. Indexing by table name requires
        ''' the base result to already hold entries for those three tables.
        ''' </summary>
        Public Overrides Function CreateNewFieldsList(customer As CustomerDTO) As MasterTablesUpdateResults

            Dim dataTables As MasterTablesUpdateResults = MyBase.CreateNewFieldsList(customer)

            dataTables(MasterTableName).UpdateParams.Add(New DBParamAndValueDTO("sett_days_code") With {.Value = "", .DBType = DbType.String})

            dataTables(TableNameEM).UpdateParams.Add(New DBParamAndValueDTO("spare") With {.Value = "", .DBType = DbType.String})
            dataTables(TableNameEUM).UpdateParams.Add(New DBParamAndValueDTO("print_basecurr") With {.Value = "", .DBType = DbType.String})

            Return dataTables

        End Function


        ''' <summary>
        ''' The PM group binds only partial_release; the key column comes from the AccountCode
        ''' binding in CreateBaseTableBindings.
        ''' </summary>
        Private Function CreateCustomerPMDTOToDBBinding() As DTOToDBBindings
            Dim DBBindings = New DTOToDBBindings

            DBBindings.Add("PartialReleaseOfOrders", "partial_release")

            Return DBBindings
        End Function

        ''' <summary>
        ''' The EUM group binds only the alternate currency; the query builder reads back just this
        ''' column from that table.
        ''' </summary>
        Private Function CreateCustomerEUMDTOToDBBinding() As DTOToDBBindings
            Dim DBBindings = New DTOToDBBindings

            DBBindings.Add("AlternateCurrency", "alt_currcode")

            Return DBBindings
        End Function


        ''' <summary>
        ''' The EM bindings. The query builder selects slcustem.*, so these columns are all read
        ''' back along with any others in that table.
        ''' </summary>
        Private Function CreateCustomerEMDTOToDBBinding() As DTOToDBBindings
            Dim DBBindings = New DTOToDBBindings

            DBBindings.Add("ECVatReg", "ecvatreg")
            DBBindings.Add("VatState", "vatstate")
            DBBindings.Add("SsdState", "ssdstate")
            DBBindings.Add("DelTerms", "delterms")
            DBBindings.Add("Nature", "nature")
            DBBindings.Add("TransportMode", "transportmode")


            Return DBBindings
        End Function

        Protected Overrides Sub ProcessArrayException()
        End Sub

        ''' <summary>
        ''' Binds only vat_register for slcustgm, using the same flag-dependent mode as the table
        ''' setting in CreateDTOToDBBindings.
        ''' </summary>
        Private Function CreateCustomerGMDTOToDBBinding() As DTOToDBBindings
            Dim DBBindings = New DTOToDBBindings

            DBBindings.Add(New DTOBinding("VATRegister", "vat_register", If(ProjectConfig.DA0370, DTOBindingMode.All, DTOBindingMode.InsertOnly)))

            Return DBBindings
        End Function

    End Class

End Namespace
