' Reads, inserts and deletes rows of the slitemextm table, keyed by a customer and item number
' pair, using Spring.NET's AdoTemplate with named parameters. The constructor hands the
' payment-management module to the base DAO, which supplies the parameter builder, the table-name
' resolution through FullTableName and the AdoTemplate. CustomerItemExist counts matching rows,
' Save always inserts a new row built from five groups of extra fields plus four invoice values,
' and Delete removes matching rows and reports whether any were removed. Save does not check for
' an existing row before inserting.
Imports Prilelia.IxleVo.SLInvoice2.DAO.SL
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Spring.Data.Common

Namespace DAO.SL

Public Class SLItemExtDAO
    Inherits SageBaseDAO
    Implements ISLItemExtDAO

    Public Sub New()
        ' The module value is passed once here and every query below relies on the base class
        ' state it sets up.
        MyBase.New(SageModules.PaymentManagement)
    End Sub

    ''' <summary>
    ''' Both arguments must be non-null, because TrimEnd is called on them before binding; trailing
    ''' padding is stripped so the lookup uses the trimmed key.
    ''' </summary>
    Public Function CustomerItemExist(ByVal customer As String, ByVal item As String) As Boolean Implements ISLItemExtDAO.CustomerItemExist
        Dim dbParam As IDbParametersBuilder = CreateDbParametersBuilder()
        dbParam.Create.Name("customer").Type(DbType.String).Value(customer.TrimEnd())
        dbParam.Create.Name("item_no").Type(DbType.String).Value(item.TrimEnd)
        Dim sqlCommand As String = "select count(*) from " & FullTableName("slitemextm") & " where customer=@customer and item_no = @item_no"
        ' count(*) always yields one row, so the scalar is 0 when nothing matches; for example two
        ' matching rows give 2 and the function returns True, none give 0 and it returns False.
        Dim recs As Integer = AdoTemplate.ExecuteScalar(CommandType.Text, sqlCommand, dbParam.GetParameters)
        If recs > 0 Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Builds 29 named parameters whose names must match the @ placeholders in InsertSQL exactly.
    ''' InvoiceExtra1 to InvoiceExtra5 must all be non-null, since each is dereferenced without a
    ''' check.
    ''' </summary>
    Public Sub Save(slitemext As InvoiceExtraDTO) Implements ISLItemExtDAO.Save
        Dim dbParam As IDbParametersBuilder = CreateDbParametersBuilder()

        With dbParam
            ' A missing analysis value is stored as ten spaces, not NULL, while a present one is
            ' trimmed, so "AB   " is stored as "AB". The same rule repeats for slots 2 to 5.
            If slitemext.InvoiceExtra1.ExtraAnal IsNot Nothing Then
                .Create.Name("extra_anal01").Type(DbType.String).Value(slitemext.InvoiceExtra1.ExtraAnal.TrimEnd)
            Else
                .Create.Name("extra_anal01").Type(DbType.String).Value(New String(" "c, 10))
            End If
            If slitemext.InvoiceExtra2.ExtraAnal IsNot Nothing Then
                .Create.Name("extra_anal02").Type(DbType.String).Value(slitemext.InvoiceExtra2.ExtraAnal.TrimEnd)
            Else
                .Create.Name("extra_anal02").Type(DbType.String).Value(New String(" "c, 10))
            End If
            If slitemext.InvoiceExtra3.ExtraAnal IsNot Nothing Then
                .Create.Name("extra_anal03").Type(DbType.String).Value(slitemext.InvoiceExtra3.ExtraAnal.TrimEnd)
            Else
                .Create.Name("extra_anal03").Type(DbType.String).Value(New String(" "c, 10))
            End If
            If slitemext.InvoiceExtra4.ExtraAnal IsNot Nothing Then
                .Create.Name("extra_anal04").Type(DbType.String).Value(slitemext.InvoiceExtra4.ExtraAnal.TrimEnd)
            Else
                .Create.Name("extra_anal04").Type(DbType.String).Value(New String(" "c, 10))
            End If
            If slitemext.InvoiceExtra5.ExtraAnal IsNot Nothing Then
                .Create.Name("extra_anal05").Type(DbType.String).Value(slitemext.InvoiceExtra5.ExtraAnal.TrimEnd)
            Else
                .Create.Name("extra_anal05").Type(DbType.String).Value(New String(" "c, 10))
            End If
            ' A missing date is bound as SqlDateTime.Null so the column receives a database NULL
            ' rather than a default date; slots 2 to 5 follow the same pattern.
            If slitemext.InvoiceExtra1.ExtraDate IsNot Nothing Then
                .Create.Name("extra_date01").Type(DbType.Date).Value(slitemext.InvoiceExtra1.ExtraDate)
            Else
                .Create.Name("extra_date01").Type(DbType.Date).Value(SqlTypes.SqlDateTime.Null)
            End If
            If slitemext.InvoiceExtra2.ExtraDate IsNot Nothing Then
                .Create.Name("extra_date02").Type(DbType.Date).Value(slitemext.InvoiceExtra2.ExtraDate)
            Else
                .Create.Name("extra_date02").Type(DbType.Date).Value(SqlTypes.SqlDateTime.Null)
            End If
            If slitemext.InvoiceExtra3.ExtraDate IsNot Nothing Then
                .Create.Name("extra_date03").Type(DbType.Date).Value(slitemext.InvoiceExtra3.ExtraDate)
            Else
                .Create.Name("extra_date03").Type(DbType.Date).Value(SqlTypes.SqlDateTime.Null)
            End If
            If slitemext.InvoiceExtra4.ExtraDate IsNot Nothing Then
                .Create.Name("extra_date04").Type(DbType.Date).Value(slitemext.InvoiceExtra4.ExtraDate)
            Else
                .Create.Name("extra_date04").Type(DbType.Date).Value(SqlTypes.SqlDateTime.Null)
            End If
            If slitemext.InvoiceExtra5.ExtraDate IsNot Nothing Then
                .Create.Name("extra_date05").Type(DbType.Date).Value(slitemext.InvoiceExtra5.ExtraDate)
            Else
                .Create.Name("extra_date05").Type(DbType.Date).Value(SqlTypes.SqlDateTime.Null)
            End If
            ' Missing descriptions become a single space rather than NULL. Present ones are
            ' trimmed at the end.
            If slitemext.InvoiceExtra1.ExtraDesc IsNot Nothing Then
                .Create.Name("extra_desc01").Type(DbType.String).Value(slitemext.InvoiceExtra1.ExtraDesc.TrimEnd)
            Else
                .Create.Name("extra_desc01").Type(DbType.String).Value(New String(" "c, 1))
            End If
            If slitemext.InvoiceExtra2.ExtraDesc IsNot Nothing Then
                .Create.Name("extra_desc02").Type(DbType.String).Value(slitemext.InvoiceExtra2.ExtraDesc.TrimEnd)
            Else
                .Create.Name("extra_desc02").Type(DbType.String).Value(New String(" "c, 1))
            End If
            If slitemext.InvoiceExtra3.ExtraDesc IsNot Nothing Then
                .Create.Name("extra_desc03").Type(DbType.String).Value(slitemext.InvoiceExtra3.ExtraDesc.TrimEnd)
            Else
                .Create.Name("extra_desc03").Type(DbType.String).Value(New String(" "c, 1))
            End If
            If slitemext.InvoiceExtra4.ExtraDesc IsNot Nothing Then
                .Create.Name("extra_desc04").Type(DbType.String).Value(slitemext.InvoiceExtra4.ExtraDesc.TrimEnd)
            Else
                .Create.Name("extra_desc04").Type(DbType.String).Value(New String(" "c, 1))
            End If
            If slitemext.InvoiceExtra5.ExtraDesc IsNot Nothing Then
                .Create.Name("extra_desc05").Type(DbType.String).Value(slitemext.InvoiceExtra5.ExtraDesc.TrimEnd)
            Else
                .Create.Name("extra_desc05").Type(DbType.String).Value(New String(" "c, 1))
            End If
            ' Flags follow the same rule as descriptions: a single space when missing, otherwise
            ' the trimmed value.
            If slitemext.InvoiceExtra1.ExtraFlag IsNot Nothing Then
                .Create.Name("extra_flag01").Type(DbType.String).Value(slitemext.InvoiceExtra1.ExtraFlag.TrimEnd)
            Else
                .Create.Name("extra_flag01").Type(DbType.String).Value(New String(" "c, 1))
            End If
            If slitemext.InvoiceExtra2.ExtraFlag IsNot Nothing Then
                .Create.Name("extra_flag02").Type(DbType.String).Value(slitemext.InvoiceExtra2.ExtraFlag.TrimEnd)
            Else
                .Create.Name("extra_flag02").Type(DbType.String).Value(New String(" "c, 1))
            End If
            If slitemext.InvoiceExtra3.ExtraFlag IsNot Nothing Then
                .Create.Name("extra_flag03").Type(DbType.String).Value(slitemext.InvoiceExtra3.ExtraFlag.TrimEnd)
            Else
                .Create.Name("extra_flag03").Type(DbType.String).Value(New String(" "c, 1))
            End If
            If slitemext.InvoiceExtra4.ExtraFlag IsNot Nothing Then
                .Create.Name("extra_flag04").Type(DbType.String).Value(slitemext.InvoiceExtra4.ExtraFlag.TrimEnd)
            Else
                .Create.Name("extra_flag04").Type(DbType.String).Value(New String(" "c, 1))
            End If
            If slitemext.InvoiceExtra5.ExtraFlag IsNot Nothing Then
                .Create.Name("extra_flag05").Type(DbType.String).Value(slitemext.InvoiceExtra5.ExtraFlag.TrimEnd)
            Else
                .Create.Name("extra_flag05").Type(DbType.String).Value(New String(" "c, 1))
            End If
            ' GetValueOrDefault turns a missing number into 0, so a stored 0 cannot be told apart
            ' from a value that was never supplied.
            .Create.Name("extra_num01").Type(DbType.Double).Value(slitemext.InvoiceExtra1.ExtraNumber.GetValueOrDefault())
            .Create.Name("extra_num02").Type(DbType.Double).Value(slitemext.InvoiceExtra2.ExtraNumber.GetValueOrDefault())
            .Create.Name("extra_num03").Type(DbType.Double).Value(slitemext.InvoiceExtra3.ExtraNumber.GetValueOrDefault())
            .Create.Name("extra_num04").Type(DbType.Double).Value(slitemext.InvoiceExtra4.ExtraNumber.GetValueOrDefault())
            .Create.Name("extra_num05").Type(DbType.Double).Value(slitemext.InvoiceExtra5.ExtraNumber.GetValueOrDefault())
            ' IIf returns Object and evaluates both branches; when InvoiceReceivedDate has no
            ' value, the parameter carries SqlDateTime.Null and the column stores NULL.
            .Create.Name("invoice_rec_date").Type(DbType.Date).Value(IIf(slitemext.InvoiceReceivedDate.HasValue, slitemext.InvoiceReceivedDate, SqlTypes.SqlDateTime.Null))
            ' PaymentReference, Item and Account are trimmed without a null check, so callers must
            ' supply all three.
            .Create.Name("payment_reference").Type(DbType.String).Value(slitemext.PaymentReference.TrimEnd)
            .Create.Name("item_no").Type(DbType.String).Value(slitemext.Item.TrimEnd)
            .Create.Name("customer").Type(DbType.String).Value(slitemext.Account.TrimEnd)
        End With

        Dim sqlCommand As String = InsertSQL()
        ' The value returned by the insert is not used; failures surface only as exceptions from
        ' AdoTemplate.
        AdoTemplate.ExecuteScalar(CommandType.Text, sqlCommand, dbParam.GetParameters)

    End Sub

    ''' <summary>
    ''' The column list and the VALUES list pair up by position. Adding a column means adding it to
    ''' both lists and adding a parameter with the same name in Save.
    ''' </summary>
    Private Function InsertSQL() As String
        Return "INSERT INTO " & FullTableName("slitemextm") & " ( extra_anal01,extra_anal02,extra_anal03,extra_anal04,extra_anal05,extra_date01,extra_date02,extra_date03,extra_date04,extra_date05,extra_desc01,extra_desc02,extra_desc03,extra_desc04,extra_desc05,extra_flag01,extra_flag02,extra_flag03,extra_flag04,extra_flag05,extra_num01,extra_num02,extra_num03,extra_num04,extra_num05,invoice_rec_date,payment_reference,item_no,customer) VALUES(@extra_anal01,@extra_anal02,@extra_anal03,@extra_anal04,@extra_anal05,@extra_date01,@extra_date02,@extra_date03,@extra_date04,@extra_date05,@extra_desc01,@extra_desc02,@extra_desc03,@extra_desc04,@extra_desc05,@extra_flag01,@extra_flag02,@extra_flag03,@extra_flag04,@extra_flag05,@extra_num01,@extra_num02,@extra_num03,@extra_num04,@extra_num05,@invoice_rec_date,@payment_reference,@item_no,@customer)"
    End Function

    ''' <summary>
    ''' Unlike the other two public methods, null arguments here are turned into empty strings
    ''' instead of throwing, and the values are bound untrimmed.
    ''' </summary>
    Public Function Delete(ByVal customer As String, ByVal item As String) As Boolean Implements ISLItemExtDAO.Delete
        Dim dbParam As IDbParametersBuilder = CreateDbParametersBuilder()
        dbParam.Create.Name("customer").Type(DbType.String).Value(If(customer, String.Empty))
        dbParam.Create.Name("item_no").Type(DbType.String).Value(If(item, String.Empty))
        Dim sqlCommand As String = String.Format("delete from {0} where customer = @customer and item_no = @item_no",
                                                 FullTableName("slitemextm"))
        ' ExecuteNonQuery returns the number of rows affected. For example, a pair with no stored
        ' row gives 0 and the method returns False, while one deleted row gives 1 and it returns
        ' True.
        Dim recs As Integer = AdoTemplate.ExecuteNonQuery(CommandType.Text, sqlCommand, dbParam.GetParameters)
        Return recs > 0
    End Function

End Class

End Namespace
