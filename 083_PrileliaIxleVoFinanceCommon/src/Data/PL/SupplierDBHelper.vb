' Maps suppliers between SupplierDTO and three tables: the plsuppm master, plsuppgm and plsuppem,
' all keyed on the supplier column. Bindings are grouped per table, and ProjectConfig.DA0370 sets
' the binding mode for the whole plsuppgm group and for each of its fields. Updates build a where
' clause from the trimmed account code. New-record parameters add an empty spare column to the
' master table.
Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Data.Framework
Imports Prilelia.IxleVo.Finance.Common.Data.Account
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account


Namespace Data.PL
Public Class SupplierDBHelper
    Inherits AccountDBHelper(Of SupplierDTO)

#Region "Properties"

    ''' <summary>
    ''' Full name of plsuppem, the table whose bindings come from CreateSupplierECDTODBBinding.
    ''' </summary>
    Protected ReadOnly Property TableNameEC As String
        Get
            Return Me.FullTableName("plsuppem")
        End Get
    End Property

    ''' <summary>
    ''' Full name of plsuppgm, the table whose bindings come from CreateSupplierTRDTODBBinding.
    ''' </summary>
    Protected ReadOnly Property TableNameGM As String
        Get
            Return Me.FullTableName("plsuppgm")
        End Get
    End Property

    Protected ReadOnly Property MasterTableName As String
        Get
            Return Me.FullTableName("plsuppm")
        End Get
    End Property

#End Region

#Region "Data Bindings"

    ''' <summary>
    ''' Starts from an empty set rather than the base bindings and registers each table's group;
    ''' plsuppgm also gets a table-wide mode of None when ProjectConfig.DA0370 is on, otherwise
    ''' DBToDTO.
    ''' </summary>
    Protected Overrides Function CreateDTOToDBBindings() As DTOToDBBindings
        Dim results As New DTOToDBBindings

        results.AddForGroup(MasterTableName, CreateBaseTableBindings())
        results.AddForGroup(TableNameGM, CreateSupplierTRDTODBBinding())
        results.AddForGroup(TableNameEC, CreateSupplierECDTODBBinding())
        results.SpecialTableProperties.Add(TableNameGM, If(ProjectConfig.DA0370, DTOBindingMode.None, DTOBindingMode.DBToDTO))

        Return results
    End Function

    ''' <summary>
    ''' Uses the same clause for every table, since each one keys on supplier; trailing spaces are
    ''' trimmed and quotes doubled, so an account code "AB'C  " gives where supplier = 'AB''C'.
    ''' </summary>
    Protected Overrides Function UpdateWhereCondition(ByVal tableName As String, ByVal masterTableDTO As SupplierDTO, ByVal paramsForChanges As MasterTablesUpdateResults) As String
        Return " where supplier = '" & masterTableDTO.AccountCode.TrimEnd.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Every plsuppgm field gets the same DA0370-driven mode as the table-wide setting in
    ''' CreateDTOToDBBindings.
    ''' </summary>
    Private Function CreateSupplierTRDTODBBinding() As DTOToDBBindings

        Dim DTODBFieldMapping As New DTOToDBBindings

        DTODBFieldMapping.Add(New DTOBinding("Surname", "surname", If(ProjectConfig.DA0370, DTOBindingMode.None, DTOBindingMode.DBToDTO)))
        DTODBFieldMapping.Add(New DTOBinding("Firstname", "first_name", If(ProjectConfig.DA0370, DTOBindingMode.None, DTOBindingMode.DBToDTO)))
        DTODBFieldMapping.Add(New DTOBinding("DateOfBirth", "date_of_birth", If(ProjectConfig.DA0370, DTOBindingMode.None, DTOBindingMode.DBToDTO)))
        DTODBFieldMapping.Add(New DTOBinding("PlaceOfBirth", "place_of_birth", If(ProjectConfig.DA0370, DTOBindingMode.None, DTOBindingMode.DBToDTO)))
        DTODBFieldMapping.Add(New DTOBinding("TaxID", "tax_id_no", If(ProjectConfig.DA0370, DTOBindingMode.None, DTOBindingMode.DBToDTO)))
        DTODBFieldMapping.Add(New DTOBinding("RetentionCode", "retention_code", If(ProjectConfig.DA0370, DTOBindingMode.None, DTOBindingMode.DBToDTO)))
        DTODBFieldMapping.Add(New DTOBinding("VATRegister", "vat_register", If(ProjectConfig.DA0370, DTOBindingMode.None, DTOBindingMode.DBToDTO)))

        Return DTODBFieldMapping

    End Function

    ''' <summary>
    ''' Plain bindings for the plsuppem columns, using the default mode of Add.
    ''' </summary>
    Private Function CreateSupplierECDTODBBinding() As DTOToDBBindings
        Dim DTODBFieldMapping As New DTOToDBBindings

        DTODBFieldMapping.Add("SsdState", "ssdstate")
        DTODBFieldMapping.Add("DelTerms", "delterms")
        DTODBFieldMapping.Add("Nature", "nature")
        DTODBFieldMapping.Add("TransportMode", "transportmode")

        Return DTODBFieldMapping
    End Function


    ''' <summary>
    ''' Extends the base master bindings; AccountCode is bound to supplier in plsuppm and also in
    ''' plsuppgm and plsuppem, which ties rows across the three tables.
    ''' </summary>
    Protected Overrides Function CreateBaseTableBindings() As DTOToDBBindings
        Dim DTODBFieldMapping As DTOToDBBindings = MyBase.CreateBaseTableBindings

        With DTODBFieldMapping
            .Add("AccountCode", "supplier", TableNameGM, TableNameEC)
            .Add("CurrencyCode", "currency")
            .Add("LetterCode", "letter_code")
            .Add("PaymentCategory", "pay_terms")
            .Add("PayIndicator", "pay_indicator")
            .Add("PaymentType", "pay_type")
            .Add("BankAccountNo", "bank_account")
            .Add("SortCode", "bank_code")
            .Add("BankName", "bank_name")
            .Add("BankBranch", "bank_branch")
            .Add("DateLastSale", "date_last_sale")
            .Add("BalanceBroughtForward", "balance_fwd_ind")
            .Add("YTDCost", "ytd_cost_of_sales")
            .Add("PaymentReference", "payment_reference")
            ' DTO analysis codes 4 to 6 are stored in the analysis_codes_21 to analysis_codes_23
            ' columns.
            .Add("AnalysisCodes.Code4", "analysis_codes_21")
            .Add("AnalysisCodes.Code5", "analysis_codes_22")
            .Add("AnalysisCodes.Code6", "analysis_codes_23")
            .Add("VATType", "vat_type")
            .Add("VatRegistrationNumber", "vat_reg_number")
            .Add("Fax", "fax")
            .Add("Telex", "telex")
            .Add("Website", "btx")
            .Add("PriceList", "price_list")
            .Add("SpecialPrice", "special_price_list")
            .Add("DiscountCode", "pop_discount_cat")
            .Add("SupplierCategory", "supplier_category")
            .Add("EDISupplier", "edi_supplier")
            .Add("AccountType", "account_type")
            .Add("SettlementCategory", "sett_category")
            .Add("CitSupplier", "cit_supplier")

            ' tol_check is read only when the configured version number is greater than 6.
            If Me.SageConfig.Sage500Version > 6 Then
                .Add(New DTOBinding("TolCheck", "tol_check", DTOBindingMode.DBToDTO))
            End If
        End With

        Return DTODBFieldMapping
    End Function

#End Region

#Region "Data Access"

    ''' <summary>
    ''' Expects the base result to contain an entry for the master table, then adds spare as an
    ''' empty string to its parameters.
    ''' </summary>
    Public Overrides Function CreateNewFieldsList(supplier As SupplierDTO) As MasterTablesUpdateResults
        Dim results As MasterTablesUpdateResults = MyBase.CreateNewFieldsList(supplier)

        With results(MasterTableName)
            .UpdateParams.Add(New DBParamAndValueDTO("spare") With {.Value = "", .DBType = DbType.String})
        End With

        Return results
    End Function

    Protected Overrides Sub ProcessArrayException()
        '' There are no arrays for the Supplier object, so we shouldnt have any difference for this method
    End Sub

#End Region

End Class
End Namespace
