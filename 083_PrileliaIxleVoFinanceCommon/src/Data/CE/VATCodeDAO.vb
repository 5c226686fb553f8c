' Reads VAT code rows from the cevatm table. GetData fetches one code by key and caches the result
' per key value. When ProjectConfig.DA0370 is set, it left-joins the cevatgm table to bring in
' extra columns. The same flag is passed to CEVatRowMapper, so the mapper reads those columns only
' when they were selected. GetCodes lists every code with its description through BuildDTO and is
' not cached.
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Spring.Data.Generic
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Cache
Imports Prilelia.API.Framework.Data

Namespace Data.CE
Public Class VATCodeDAO
    Inherits SageBaseDAO
    Implements IVATCodeDAO

    Const _cacheName As String = "SageCompanyCache"
    Const _useTypeNameInCacheKey As Boolean = True


#Region "Constructors"
    Protected Sub New()
        MyBase.New(SageModules.AP)
    End Sub
#End Region

    ''' <summary>
    ''' Results are cached by the vatCode argument. The key has its trailing spaces trimmed and its
    ''' quotes doubled before it is written into the SQL.
    ''' </summary>
    <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
    Public Function GetData(ByVal vatCode As String) As VATCodeDTO Implements IVATCodeDAO.GetData

        'No need Sage cleared...this is a look-up table...

        DataAccessed += 1

        Dim Sql As String
        Dim selectSql As String

        ' These columns are shared by both query shapes. vat_code is added separately because the
        ' join form needs it qualified.
        selectSql = "description, percentage, vat_expiry_date, new_vat_code, " _
        & "input_output, tolerance, control_acct, difference_acct, " _
        & "discount_acct, prepayment_acct, net_acct, contra_acct, " _
        & "service_code, second_vat_code, " _
        & " unauth_sett_disc, auth_sett_disc "

        ' Without the flag only cevatm is read, and the result has none of the join columns.
        If ProjectConfig.DA0370 = False Then
            Sql = "select vat_code," + selectSql + " from " & FullTableName("cevatm") & " where vat_code = '" & vatCode.TrimEnd.Replace("'", "''") & "'"
        Else
            ' vat_code and spare are taken from t1 explicitly. The shared columns stay
            ' unqualified, so they must not also exist in cevatgm, or the join would make them
            ' ambiguous.
            selectSql = "t1.vat_code, t1.spare, " + selectSql + " ,t2.round_rule, t2.line_code, t2.ledger, t2.pending_account, t2.contra_account, t2.non_recov_rate "
            ' Because this is a left join, a code with no cevatgm row still returns one row, with
            ' the join columns null. More than one cevatgm row for the code gives several rows,
            ' which QueryForObject rejects.
            Sql = "select " + selectSql + " from " & FullTableName("cevatm") & " t1 left join " + FullTableName("cevatgm") + " t2 on t1.vat_code = t2.vat_code where t1.vat_code = '" & vatCode.TrimEnd.Replace("'", "''") & "'"
        End If

        ' The mapper gets the same flag, so it reads the join-only columns only when they were
        ' selected. An unknown code gives Nothing, which the callers report.
        Try
            Return AdoTemplate.QueryForObject(Of VATCodeDTO) _
                (CommandType.Text, Sql, New CEVatRowMapper(ProjectConfig.DA0370))
        Catch ex As Spring.Dao.EmptyResultDataAccessException
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the code and description of every cevatm row with trailing padding removed. An empty
    ''' table gives an empty list.
    ''' </summary>
    Public Function GetCodes() As System.Collections.Generic.List(Of VATCodeDTO) Implements IVATCodeDAO.GetCodes

        Dim vatCodeDTOList As List(Of VATCodeDTO) = New List(Of VATCodeDTO)

        Dim sql As String

        sql = "select vat_code,description from " & FullTableName("cevatm")

        Dim Ds As DataSet = MyBase.GetData(sql)

        If (Ds.Tables(0).Rows.Count > 0) Then
            For Each row As DataRow In Ds.Tables(0).Rows
                vatCodeDTOList.Add(BuildDTO(row))
            Next
        End If

        Return vatCodeDTOList

    End Function

    ''' <summary>
    ''' Fills only VatCode and Description; the other DTO members keep their defaults.
    ''' </summary>
    Private Function BuildDTO(ByVal Row As DataRow) As VATCodeDTO
        Dim vatCodeDTO As VATCodeDTO = New VATCodeDTO()

        vatCodeDTO.VatCode = Row("vat_code").ToString.TrimEnd()
        vatCodeDTO.Description = Row("description").ToString.TrimEnd()

        Return vatCodeDTO
    End Function


    ''' <summary>
    ''' Maps by column name, so the column order in the select does not matter.
    ''' </summary>
    Private Class CEVatRowMapper
        Implements IRowMapper(Of VATCodeDTO)

        Private _DA0370InUse As Boolean

        Property DA0370InUse() As Boolean
            Get
                Return _DA0370InUse
            End Get
            Set(ByVal value As Boolean)
                _DA0370InUse = value
            End Set
        End Property

        Public Sub New(ByVal da0370 As Boolean)
            DA0370InUse = da0370
        End Sub

        ''' <summary>
        ''' The reader must be a NullMappingDataReader, or the cast throws.
        ''' </summary>
        Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As VATCodeDTO Implements IRowMapper(Of VATCodeDTO).MapRow
            Dim VATCodeDTO As VATCodeDTO = New VATCodeDTO
            Dim nullMappingReader = DirectCast(reader, NullMappingDataReader)

            VATCodeDTO.VatCode = nullMappingReader.GetString("vat_code")
            VATCodeDTO.VatExpiryDate = nullMappingReader.GetString("vat_expiry_date")
            VATCodeDTO.UnauthSettDisc = nullMappingReader.GetString("unauth_sett_disc")
            ' Tolerance and percentage are read as text and converted with CDbl, which parses
            ' using the current culture.
            VATCodeDTO.Tolerance = CDbl(nullMappingReader.GetString("tolerance"))
            VATCodeDTO.ServiceCode = nullMappingReader.GetString("service_code")
            VATCodeDTO.SecondVatCode = nullMappingReader.GetString("second_vat_code")
            VATCodeDTO.PrepaymentAcct = nullMappingReader.GetString("prepayment_acct")
            VATCodeDTO.Percentage = CDbl(nullMappingReader.GetString("Percentage"))
            VATCodeDTO.NewVatCode = nullMappingReader.GetString("new_vat_code")
            VATCodeDTO.NetAcct = nullMappingReader.GetString("net_acct")
            VATCodeDTO.InputOutput = nullMappingReader.GetString("input_output")
            VATCodeDTO.DifferenceAcct = nullMappingReader.GetString("difference_acct")
            VATCodeDTO.Description = nullMappingReader.GetString("description")
            VATCodeDTO.ControlAcct = nullMappingReader.GetString("control_acct")
            VATCodeDTO.AuthSettDisc = nullMappingReader.GetString("auth_sett_disc")
            VATCodeDTO.DiscountAcct = nullMappingReader.GetString("discount_acct")
            VATCodeDTO.ContraAcct = nullMappingReader.GetString("contra_acct")

            ' These are read only when the join ran, because otherwise the columns are not in the
            ' result.
            If DA0370InUse Then
                VATCodeDTO.PendingAccount = nullMappingReader.GetString("pending_account")
                VATCodeDTO.Spare = nullMappingReader.GetString("Spare")
                VATCodeDTO.RoundRule = nullMappingReader.GetString("round_rule")
                ' NonRecovRate is read directly as a double, unlike the two CDbl conversions
                ' above.
                VATCodeDTO.NonRecovRate = nullMappingReader.GetDouble("non_recov_rate")
                VATCodeDTO.LineCode = nullMappingReader.GetString("line_code")
                VATCodeDTO.Ledger = nullMappingReader.GetString("ledger")
                VATCodeDTO.ContraAccount = nullMappingReader.GetString("contra_account")
            End If

            Return VATCodeDTO
        End Function
    End Class

End Class
End Namespace
