' Reads and writes currency rows in table cencurm and, when ProjectConfig.DA0659 is set, matching
' extension rows in cencurem that share the same base, year, code and type key. Reads build SQL
' through query builders or inline strings and turn each row into a DTO through one of the nested
' row mappers, chosen by the DA0659 flag. Most read methods carry CacheResultsByParameter on the
' cache named by _cacheName, and Save and Delete carry InvalidateCache on that same name. Save
' inserts the cencurm row before the cencurem row, and Delete removes them in the same order with
' one set of key parameters. ZeroJulianDate stands for an empty date in cencurem, both when
' writing and when mapping rows back.
Imports System.Data
Imports System.Data.Common
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Cache
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Finance.Common.Validation.PeriodDates
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Spring.Caching
Imports Spring.Data.Common
Imports Spring.Data.Generic
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data

Namespace Data.CE
Public Class CECurrencyDAO
    Inherits SageBaseDAO
    Implements ICECurrencyDAO

    ''' <summary>
    ''' The cached reads and the two invalidating writes all use this one name, so Save and Delete
    ''' act on the cache that the reads fill.
    ''' </summary>
    Private Const _cacheName As String = "SageCompanyCache"
    Private Const _useTypeNameInCacheKey As Boolean = True

    Public Sub New()
        MyBase.New(Global.Prilelia.IxleVo.Common.Types.SageModules.Finance)
    End Sub
    Private Class CompareYears
        Implements IComparer(Of String)
        ''' <summary>
        ''' Orders two-digit year strings by their century-expanded values from
        ''' ValidPeriod.ConvertToCentury rather than by the raw text. CShort throws on a year that
        ''' is not numeric, so every year in the list being sorted must parse.
        ''' </summary>
        Public Function Compare(s1 As String, s2 As String) As Integer Implements IComparer(Of String).Compare
            Return CShort(ValidPeriod.ConvertToCentury(CShort(s1)) - ValidPeriod.ConvertToCentury(CShort(s2)))
        End Function
    End Class
#Region " Row Mappers "
    Private Class CECurrRowMapper
        Implements IRowMapper(Of CECurrencyDTO)
        ''' <summary>
        ''' Maps the eleven columns shared by every currency row. Overridable so the DA0659 mappers
        ''' can call it first and then add the extension fields to the same object.
        ''' </summary>
        Public Overridable Function MapRow(ByVal reader As IDataReader, ByVal rowNum As Integer) As CECurrencyDTO _
        Implements IRowMapper(Of CECurrencyDTO).MapRow

            ' The cast assumes AdoTemplate supplies a NullMappingDataReader, and it throws if any
            ' other reader type arrives.
            Dim nullMappedReader = CType(reader, NullMappingDataReader)
            Dim retObj As New CECurrencyDTO
            With retObj
                .Base = nullMappedReader.GetString("currency_base")
                .Code = nullMappedReader.GetString("currency_code")
                .ConversionOperator = nullMappedReader.GetString("conv_operator")
                .Description = nullMappedReader.GetString("currency_desc")
                .Frequency = nullMappedReader.GetString("frequency")
                .RoundAccount = nullMappedReader.GetString("round_acct")
                .Tolerance = nullMappedReader.GetDouble("tolerance")
                .Type = nullMappedReader.GetString("currency_type")
                .TypeDescription = nullMappedReader.GetString("type_desc")
                .Year = nullMappedReader.GetString("currency_year")

                .DecimalPlaces = nullMappedReader.GetInteger("decplaces")
            End With
            Return retObj
        End Function
    End Class

    Private Class CECurrRowMapperDA0659
        Inherits CECurrRowMapper
        Public Overrides Function MapRow(ByVal reader As IDataReader, ByVal rowNum As Integer) As CECurrencyDTO
            Dim nullMappedReader = CType(reader, NullMappingDataReader)

            ' The base mapper fills the common fields first, so this override only adds the
            ' cencurem columns.
            Dim retObj As CECurrencyDTO = MyBase.MapRow(reader, rowNum)

            ' A result with 13 or fewer columns has no extension data, so the extension properties
            ' keep their defaults instead of failing on missing columns.
            If nullMappedReader.FieldCount > 13 Then
                With retObj
                    .CrossCurrency = nullMappedReader.GetString("cross_currency")
                    Dim crossDate = nullMappedReader.GetDate("cross_date")
                    'now cross_date is also nullable in cencurme so setting date to null as done within update screen
                    If crossDate = ZeroJulianDate Then
                        .CrossDate = Nothing
                    Else
                        .CrossDate = crossDate
                    End If

                    Dim fixedDate = nullMappedReader.GetDate("fixed_date")
                    'now fixed_date is also nullable in cencurme so setting date to null as done within update screen
                    If fixedDate = ZeroJulianDate Then
                        .FixedDate = Nothing
                    Else
                        .FixedDate = fixedDate
                    End If

                    .FixedIndicator = nullMappedReader.GetString("fixed_indicator")
                    .ObsoleteIndicator = nullMappedReader.GetString("obsolete_indicator")
                    .PairCurrencyBase = nullMappedReader.GetString("pair_currency_base")
                    .PairCurrencyCode = nullMappedReader.GetString("pair_currency_code")
                    .PriceDecimalPlaces = nullMappedReader.GetInteger("price_decplaces")
                    .SignificantDigits = nullMappedReader.GetInteger("significant_digits")
                    .SubDenomination = nullMappedReader.GetString("sub_denomination")
                End With
            End If

            Return retObj
        End Function
    End Class

    'only for single hit for closest 
    Private Class CECurrRowMapperDA0659ForSingle
        Inherits CECurrRowMapper
        ''' <summary>
        ''' Used only by GetClosest. Unlike the DA0659 mapper it never reads cross_currency,
        ''' pair_currency_base or pair_currency_code and sets them to empty strings, so the closest
        ''' query does not need those columns.
        ''' </summary>
        Public Overrides Function MapRow(ByVal reader As IDataReader, ByVal rowNum As Integer) As CECurrencyDTO
            Dim nullMappedReader = CType(reader, NullMappingDataReader)

            Dim retObj As CECurrencyDTO = MyBase.MapRow(reader, rowNum)

            If nullMappedReader.FieldCount > 13 Then
                With retObj
                    .CrossCurrency = String.Empty
                    Dim crossDate = nullMappedReader.GetDate("cross_date")
                    ' Same ZeroJulianDate-to-Nothing rule as the DA0659 mapper, which keeps a date
                    ' saved as empty reading back as Nothing.
                    If crossDate = ZeroJulianDate Then
                        .CrossDate = Nothing
                    Else
                        .CrossDate = crossDate
                    End If
                    Dim fixedDate = nullMappedReader.GetDate("fixed_date")
                    If fixedDate = ZeroJulianDate Then
                        .FixedDate = Nothing
                    Else
                        .FixedDate = fixedDate
                    End If
                    .FixedIndicator = nullMappedReader.GetString("fixed_indicator")
                    .ObsoleteIndicator = nullMappedReader.GetString("obsolete_indicator")
                    .PairCurrencyBase = String.Empty
                    .PairCurrencyCode = String.Empty
                    .PriceDecimalPlaces = nullMappedReader.GetInteger("price_decplaces")
                    .SignificantDigits = nullMappedReader.GetInteger("significant_digits")
                    .SubDenomination = nullMappedReader.GetString("sub_denomination")
                End With
            End If

            Return retObj
        End Function
    End Class
#End Region


    <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
    Public Function GetData(ByVal base As String, ByVal year As String, _
    ByVal currency As String, ByVal type As String) As CECurrencyDTO Implements ICECurrencyDAO.GetData
        DataAccessed += 1
        Dim qb As CencurQueryBuilder
        qb = CreateQueryBuilder(Of CencurQueryBuilder)()
        qb.Base = base
        qb.Code = currency
        qb.Year = year
        qb.Type = type

        Dim sSQL As String = qb.BuildQuery
        ' With DA0659 off, the base mapper leaves every extension property at its default.
        Dim rowMapper As IRowMapper(Of CECurrencyDTO) = If(ProjectConfig.DA0659, New CECurrRowMapperDA0659(), _
                                                           New CECurrRowMapper())
        ' No row for the base, year, code and type gives Nothing, which the callers test for.
        Try
            ' Exactly one row is expected. A result with more than one row raises a size exception
            ' that this Catch does not handle, so it reaches the caller.
            Return AdoTemplate.QueryForObject(Of CECurrencyDTO) _
            (CommandType.Text, sSQL, rowMapper)
        Catch ex As Spring.Dao.EmptyResultDataAccessException
            Return Nothing
        End Try
    End Function

#Region " Save  "

    ''' <summary>
    ''' The leading space lets callers append this text straight after the table name. The parameter
    ''' names must stay in step with those created in CreateBaseParams.
    ''' </summary>
    Private Function WhereSQL() As String
        Return " where currency_base=@base and currency_year=@year and " & _
        "currency_code=@currency and currency_type=@type"
    End Function

    ''' <summary>
    ''' Builds the four key parameters named as in WhereSQL. Save and SaveDA0659 add further
    ''' parameters to the returned builder before executing.
    ''' </summary>
    Private Function CreateBaseParams(ByVal base As String, ByVal year As String, ByVal currency As String, ByVal type As String) As IDbParametersBuilder
        Dim parmBuilder As IDbParametersBuilder
        parmBuilder = CreateDbParametersBuilder()
        parmBuilder.Create().Name("base").Type(DbType.String).Size(3).Value(base)
        parmBuilder.Create().Name("year").Type(DbType.String).Size(2).Value(year)
        parmBuilder.Create().Name("currency").Type(DbType.String).Size(3).Value(currency)
        parmBuilder.Create().Name("type").Type(DbType.String).Size(2).Value(type)
        Return parmBuilder
    End Function

    ' need invalidation
    <InvalidateCache(_cacheName)>
    Public Sub Save(cecurrDTO As CECurrencyDTO) Implements ICECurrencyDAO.Save

        ' The column list and the values list must keep the same order, because each column is
        ' matched to the value in the same position.
        Dim fields As String = "(" & "[currency_base],[currency_year],[currency_code]," & _
        "[currency_type],[currency_desc],[conv_operator],[type_desc]," & _
        "[frequency],[decplaces],[cheque_lang],[round_acct],[tolerance]" & ") "
        Dim vals As String = " values " & _
        " (@base, @year, @currency, @type, @currency_desc, @conv_operator," & _
        " @type_desc, @frequency, @decplaces, @cheque_lang, @round_acct, @tolerance)"
        Dim sSQL As String = "insert into " & FullTableName("cencurm") & fields & vals

        With cecurrDTO
            Dim parmBuilder As IDbParametersBuilder = CreateBaseParams(.Base, .Year, .Code, .Type)
            parmBuilder.Create().Name("currency_desc").Type(DbType.String).Size(30).Value(.Description)
            parmBuilder.Create().Name("conv_operator").Type(DbType.String).Size(1).Value(.ConversionOperator)
            parmBuilder.Create().Name("type_desc").Type(DbType.String).Size(30).Value(.TypeDescription)
            parmBuilder.Create().Name("frequency").Type(DbType.String).Size(1).Value(.Frequency)
            parmBuilder.Create().Name("decplaces").Type(DbType.Int32).Value(.DecimalPlaces)
            ' cheque_lang is always written as an empty string. The DTO has no value for it.
            parmBuilder.Create().Name("cheque_lang").Type(DbType.String).Size(3).Value(String.Empty)
            parmBuilder.Create().Name("round_acct").Type(DbType.String).Size(16).Value(.RoundAccount)
            parmBuilder.Create().Name("tolerance").Type(DbType.Double).Value(.Tolerance)

            AdoTemplate.ExecuteNonQuery(CommandType.Text, sSQL, parmBuilder.GetParameters)
        End With

        ' The extension row is inserted only after the cencurm insert has returned, and it uses
        ' the same key values.
        If ProjectConfig.DA0659 Then
            SaveDA0659(cecurrDTO)
        End If
    End Sub

    ''' <summary>
    ''' Written into the cencurem date columns in place of an empty date. The DA0659 mappers turn
    ''' this value back into Nothing when they read it.
    ''' </summary>
    Public Shared ReadOnly Property ZeroJulianDate() As Date
        Get
            Return #12/31/1899#
        End Get
    End Property

    ''' <summary>
    ''' Protected Overridable, so a subclass can change how the extension row is written. It is
    ''' called only from Save, after the main row is in place.
    ''' </summary>
    Protected Overridable Sub SaveDA0659(cecurrDTO As CECurrencyDTO)

        Dim fields As String = "(" & ("[currency_base],[currency_year],[currency_code]," & _
        "[currency_type],[pair_currency_base],[pair_currency_code]," & _
        "[significant_digits],[cross_currency],[cross_date], [fixed_indicator],[fixed_date]," & _
        "[sub_denomination],[obsolete_indicator],[price_decplaces]") & ") "

        Dim vals As String = " values " & (" (@base, @year, @currency, @type, @pair_currency_base," & _
        "@pair_currency_code,@significant_digits,@cross_currency,@cross_date, @fixed_indicator," & _
        "@fixed_date,@sub_denomination,@obsolete_indicator,@price_decplaces )")
        ' Targets cencurem, not cencurm. The key columns repeat the main row's key so the two rows
        ' can be joined and deleted together.
        Dim sSQL As String = "insert into " & FullTableName("cencurem") & fields & vals

        With cecurrDTO
            Dim parmBuilder As IDbParametersBuilder = CreateBaseParams(.Base, .Year, .Code, .Type)
            parmBuilder.Create().Name("pair_currency_base").Type(DbType.String).Size(3).Value(.PairCurrencyBase)
            parmBuilder.Create().Name("pair_currency_code").Type(DbType.String).Size(3).Value(.PairCurrencyCode)
            parmBuilder.Create().Name("significant_digits").Type(DbType.Int32).Value(.SignificantDigits)
            parmBuilder.Create().Name("cross_currency").Type(DbType.String).Size(3).Value(.CrossCurrency)
            'If .CrossDate is nothing we want to insert ZeroJulianDate                    
            parmBuilder.Create().Name("cross_date").Type(DbType.Date).Value(If(.CrossDate, ZeroJulianDate))
            parmBuilder.Create().Name("fixed_indicator").Type(DbType.String).Size(1).Value(.FixedIndicator)
            'If .FixedDate is nothing we want to insert ZeroJulianDate            
            parmBuilder.Create().Name("fixed_date").Type(DbType.Date).Value(If(.FixedDate, ZeroJulianDate))

            parmBuilder.Create().Name("sub_denomination").Type(DbType.String).Size(1).Value(.SubDenomination)
            parmBuilder.Create().Name("obsolete_indicator").Type(DbType.String).Size(1).Value(.ObsoleteIndicator)
            parmBuilder.Create().Name("price_decplaces").Type(DbType.Int32).Value(.PriceDecimalPlaces)
            AdoTemplate.ExecuteNonQuery(CommandType.Text, sSQL, parmBuilder.GetParameters)
        End With
    End Sub

#End Region  ' Save  

#Region " GetClosest  "

    ''' <summary>
    ''' The shorter overloads fill the missing arguments with empty strings, and the closest builder
    ''' adds no condition for those. For example, GetClosest("USD") runs GetClosest("", "USD", "",
    ''' ""), which filters on currency_code only.
    ''' </summary>
    <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
    Public Function GetClosest(ByVal currency As String) As CECurrencyDTO Implements ICECurrencyDAO.GetData, ICECurrencyDAO.GetClosest
        Return GetClosest(String.Empty, currency, String.Empty)
    End Function

    <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
    Public Function GetClosest(ByVal base As String, ByVal currency As String) As CECurrencyDTO Implements ICECurrencyDAO.GetData, ICECurrencyDAO.GetClosest
        Return GetClosest(base, currency, String.Empty)
    End Function

    <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
    Public Function GetClosest(ByVal base As String, ByVal currency As String, _
    ByVal type As String) As CECurrencyDTO Implements ICECurrencyDAO.GetClosest
        ' An empty year removes the year bound, so rows of every year compete and the latest by
        ' CompareYears wins.
        Return GetClosest(base, currency, type, String.Empty)
    End Function

    <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
    Public Function GetClosest(ByVal base As String, ByVal currency As String, _
    ByVal type As String, ByVal year As String) As CECurrencyDTO Implements ICECurrencyDAO.GetClosest
        DataAccessed += 1
        Dim retObj As CECurrencyDTO
        Dim qb As CencurQueryBuilderClosest
        qb = CreateQueryBuilder(Of CencurQueryBuilderClosest)()
        qb.Base = base
        qb.Code = currency
        qb.Year = year
        qb.Type = type

        Dim sSQL As String = qb.BuildQuery
        ' The single-hit mapper is used here, so a closest lookup never fills the cross or pair
        ' currency fields.
        Dim rowMapper As IRowMapper(Of CECurrencyDTO) = If(ProjectConfig.DA0659, New CECurrRowMapperDA0659ForSingle(), _
                                                           New CECurrRowMapper())
        Dim list As IList(Of CECurrencyDTO)
        list = AdoTemplate.QueryWithRowMapper(Of CECurrencyDTO) _
        (CommandType.Text, sSQL, rowMapper)

        ' When no row matches, the method returns Nothing rather than throwing, unlike the
        ' QueryForObject path in GetData.
        If list.Count = 0 Then
            retObj = Nothing
        Else
            ' The highest century-expanded year is returned. OrderByDescending is a stable sort,
            ' so rows with equal years keep the order the query returned them in, and First takes
            ' the earliest of those.
            retObj = list.OrderByDescending(Function(x) x.Year, New CompareYears()).First
        End If
        Return retObj
    End Function

#End Region

#Region " Exists "
    ' Same method is in master too hence not invalidating cache

    <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
    Public Function Exists(ByVal base As String, ByVal year As String, _
    ByVal currency As String, ByVal type As String) As Boolean Implements ICECurrencyDAO.Exists
        DataAccessed += 1
        Dim retVal As Boolean = False
        Dim sSQL As String = String.Format("select count(*) from {0} {1}", _
        FullTableName("cencurm"), WhereSQL)
        Dim paramBuilder As IDbParametersBuilder = CreateBaseParams(base, year, currency, type)
        ' count(*) is read as a scalar: a count of 0 gives False and a count of 2 gives True. Only
        ' cencurm is checked, not cencurem.
        retVal = (CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sSQL, paramBuilder.GetParameters)) > 0)
        Return retVal
    End Function

    <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
    Public Function Exists(ByVal currencyCode As String) As Boolean Implements ICECurrencyDAO.Exists
        DataAccessed += 1
        Dim retVal As Boolean = False
        Dim sSQL As String = String.Format("select count(*) from {0} where currency_code=@currency_code", _
        FullTableName("cencurm"))
        Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
        paramBuilder.Create().Name("currency_code").Type(DbType.String).Size(3).Value(currencyCode)
        ' Matches the code in any base, year or type, so a code present in any single row counts
        ' as existing.
        retVal = (CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sSQL, paramBuilder.GetParameters)) > 0)
        Return retVal
    End Function
#End Region  '  Exists 

#Region " CurrencyBrowseData "
    Private Class BrowseCurrencyRowMapper
        Implements IRowMapper(Of CurrencyCodeDTO)
        Public Function MapRow(ByVal reader As IDataReader, ByVal rowNum As Integer) As CurrencyCodeDTO _
         Implements IRowMapper(Of CurrencyCodeDTO).MapRow
            Dim nullMappedReader = CType(reader, NullMappingDataReader)
            Dim retObj As New CurrencyCodeDTO
            With retObj
                .CurrencyCode = nullMappedReader.GetString("currency_code")
                .Description = nullMappedReader.GetString("currency_desc")
            End With
            Return retObj
        End Function
    End Class

    Function CurrencyBrowseData() As List(Of CurrencyCodeDTO) _
    Implements ICECurrencyDAO.CurrencyBrowseData
        ' Distinct applies to the code and description pair, so a code stored with two different
        ' descriptions appears twice. This read has no cache attribute and queries the table on
        ' every call.
        Dim sqlSting As String = "select distinct currency_code ,currency_desc from " & FullTableName("cencurm")
        Return AdoTemplate.QueryWithRowMapper(Of CurrencyCodeDTO) _
         (CommandType.Text, sqlSting, New BrowseCurrencyRowMapper())
    End Function
#End Region

#Region " FindFrequencyForType"

    ' Invalidation is required as both cecurrency and cecurrencyForexLimit uses this
    <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
    Public Function FindFrequencyForType(type As String) As String Implements ICECurrencyDAO.FindFrequencyForType
        Dim sqlSting As String = "select frequency from " & FullTableName("cencurm") & " where currency_type=@type"
        Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
        paramBuilder.Create().Name("type").Type(DbType.String).Size(2).Value(type)
        ' ExecuteScalar returns the first column of the first row. With no order by, the row
        ' chosen among several of the same type is not fixed. With no matching row the scalar is
        ' Nothing, and CStr(Nothing) returns Nothing.
        Return CStr(AdoTemplate.ExecuteScalar(CommandType.Text, sqlSting, paramBuilder.GetParameters))
    End Function

#End Region

#Region " FindFrequencyDTOForType"
    ' Invalidation is required as both cecurrency and cecurrencyForexLimit uses this
    <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
    Public Function FindFrequencyDTOForType(type As String) As CECurrencyDTO _
    Implements ICECurrencyDAO.FindFrequencyDTOForType
        'Need to ORDER BY NEWEST ITEM ON TOP
        Dim sqlSting As String = "select * from " & FullTableName("cencurm") & " where currency_type=@type order by type_desc DESC"
        ' The query orders by type_desc descending and the first mapped row is taken. No match
        ' returns Nothing.
        Dim paramBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
        paramBuilder.Create().Name("type").Type(DbType.String).Size(2).Value(type)
        ' The base mapper is used whatever DA0659 says, and the query reads only cencurm, so the
        ' extension fields of the result stay at their defaults.
        Dim list = AdoTemplate.QueryWithRowMapper(Of CECurrencyDTO)(CommandType.Text, sqlSting, New CECurrRowMapper(), paramBuilder.GetParameters)
        If (list.Count = 0) Then
            Return Nothing
        End If
        Return list.First()
    End Function

#End Region '=======================================================

#Region " Delete "

    ' needs invalidation
    <InvalidateCache(_cacheName)>
    Public Sub Delete(ByVal base As String, ByVal year As String, _
    ByVal currency As String, ByVal type As String) Implements ICECurrencyDAO.Delete
        Dim sSQL As String
        ' WhereSQL supplies its own leading space, so the statement is well formed without a
        ' separator.
        sSQL = "delete from " & FullTableName("cencurm") & WhereSQL()
        Dim paramBuilder As IDbParametersBuilder = CreateBaseParams(base, year, currency, type)
        AdoTemplate.ExecuteNonQuery(CommandType.Text, sSQL, paramBuilder.GetParameters)

        If ProjectConfig.DA0659 Then
            sSQL = "delete from " & FullTableName("cencurem") & WhereSQL()
            ' The same key parameters are reused for the second delete, so the cencurem row with
            ' the matching key is removed as well.
            AdoTemplate.ExecuteNonQuery(CommandType.Text, sSQL, paramBuilder.GetParameters)
        End If
    End Sub

#End Region ' Delete 

#Region "GetCurrencyTypes"

    Private Class CurrencyTypeRowMapper
        Implements IRowMapper(Of CurrencyTypeDTO)

        Public Function MapRow(reader As IDataReader, rowNum As Integer) As CurrencyTypeDTO Implements IRowMapper(Of CurrencyTypeDTO).MapRow
            Dim nullMappedReader = CType(reader, NullMappingDataReader)
            ' Columns are read by position, so the select must keep currency_type first and
            ' type_desc second.
            Return New CurrencyTypeDTO With {.CurrencyType = nullMappedReader.GetString(0), .Description = nullMappedReader.GetString(1)}
        End Function
    End Class

    Function GetCurrencyTypes() As List(Of CurrencyTypeDTO) Implements ICECurrencyDAO.GetCurrencyTypes
        ' Distinct over type and description gives one entry per pair. Like CurrencyBrowseData,
        ' this read carries no cache attribute.
        Dim sqlString As String = "select distinct currency_type, type_desc from " & FullTableName("cencurm")
        Dim list = AdoTemplate.QueryWithRowMapper(Of CurrencyTypeDTO)(CommandType.Text, sqlString, New CurrencyTypeRowMapper())
        Return CType(list, List(Of CurrencyTypeDTO))
    End Function

#End Region

End Class

End Namespace
