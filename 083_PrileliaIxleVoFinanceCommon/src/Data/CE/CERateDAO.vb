' Reads and writes currency exchange rate rows in the ceratem table for the CE module. The read
' methods carry a caching attribute and the change methods carry an invalidation attribute, and
' both attributes name the same cache. Every WHERE clause and parameter set comes from one lazily
' created CERateDBHelper, so each clause and its parameter builder must name the same parameters.
' The GetClosestRate overloads all funnel into the six-argument version, and every query result is
' turned into a DTO by BuildDTO.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Spring.Data.Common
Imports Prilelia.IxleVo.Common.Data.CachedDateUtils
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Cache
Namespace Data.CE
    Public Class CeRateDAO
        Inherits SageBaseDAO
        Implements ICERateDAO
        ''' <summary>
        ''' The read and change attributes must share this name, or Add and Delete would not clear
        ''' the cached results.
        ''' </summary>
        Private Const _cacheName As String = "SageCompanyCache"
        Private Const _useTypeNameInCacheKey = True


        ''' <summary>
        ''' The constructor is Protected, so instances can only be created through a derived type.
        ''' </summary>
        Protected Sub New()
            MyBase.New(SageModules.Ce)
        End Sub

        Public Property CECurrencyDAO As ICECurrencyDAO


#Region "Get"
        <CacheResultsByParameterAttribute(_cacheName, _useTypeNameInCacheKey)>
        Public Overridable Function GetData(base As String,
                                            year As String,
                                            currency As String,
                                            type As String,
                                            spotDate As Date?,
                                            period As String) As CERateDTO _
            Implements ICERateDAO.GetData
            ' DataAccessed is incremented once each time this body actually runs.
            DataAccessed += 1
            ' This is an exact match on the keys that the helper's full clause covers, filled from
            ' all six arguments in the order BaseParameters expects.
            Dim sql As String = "select * from " & FullTableName("ceratem") & GetDBHelper().FullWhereSQL()
            Dim builder As IDbParametersBuilder = GetDBHelper().BaseParameters(year, base, currency, type, spotDate, period)

            Dim results As DataSet = AdoTemplate.ClassicAdoTemplate.DataSetCreateWithParams(CommandType.Text, sql, builder.GetParameters())

            ' No matching row gives Nothing; with several rows only the first is mapped.
            If results.Tables(0).Rows.Count = 0 Then
                GetData = Nothing
            Else
                Dim rate As CERateDTO = BuildDTO(results.Tables(0).Rows(0))
                ' Only this lookup records the source table in RecordsFound; GetClosestRate does
                ' not.
                rate.RecordsFound.Add(FullTableName("ceratem"))
                GetData = rate
            End If
        End Function

#Region "GetClosestRate"

        ' Returns the rate of the same currency and type whose spot date, or currency year and period,
        ' is closest to but not later than the given one; without either, the rate of the given currency year.
        <CacheResultsByParameterAttribute(_cacheName, _useTypeNameInCacheKey)>
        Public Function GetClosestRate(base As String, year As String, currency As String, type As String, spotDate As Date?, period As String) As CERateDTO Implements ICERateDAO.GetClosestRate
            DataAccessed += 1
            ' A spot date and a non-blank period together are rejected before any SQL is built.
            If spotDate.HasValue And Not String.IsNullOrWhiteSpace(period) Then
                Throw New ArgumentException("Cannot use both a period and a spot date")
            End If
            Dim sql As String
            Dim sqlCE As String = "SELECT *  FROM " & FullTableName("ceratem")
            Dim subSQL As String
            Dim builder As IDbParametersBuilder
            If spotDate.HasValue Then
                ' Spot-date case: the subquery finds the latest spot_date on or before the given
                ' date for the same base, currency and type, ignoring year. For example, with
                ' rates on 1 March and 15 March and a request for 10 March, the 1 March row is
                ' returned.
                subSQL = "(select max(spot_date) " &
                               "FROM " & FullTableName("ceratem") & GetDBHelper().BaseWhereSQL() &
                               " and spot_date <= @SpotDate)"
                sql = sqlCE & GetDBHelper().BaseWhereSQL() & " and spot_date = " & subSQL
                builder = GetDBHelper().BaseParameters(base, currency, type, spotDate)
            ElseIf Not String.IsNullOrWhiteSpace(period) Then

                ' Period case: year and period are concatenated and compared as strings. For
                ' example, year "2023" and period "05" become "202305", and the largest stored
                ' combination not above it is chosen.
                subSQL = "(select max(currency_year + period) " &
                               "FROM " & FullTableName("ceratem") & GetDBHelper().BaseWhereSQL() &
                               " and  (currency_year+period) <= @YearPeriod)"
                sql = sqlCE & GetDBHelper().BaseWhereSQL() & " AND currency_year + period = " & subSQL

                ' Oracle joins strings with ||, so every "+" in the finished SQL is rewritten,
                ' including any that come from the helper's clauses.
                If IsOracle Then
                    sql = sql.Replace("+", "||")
                End If

                ' spotDate is always empty here because of the earlier check, so only the base
                ' keys plus the combined YearPeriod value are bound.
                builder = GetDBHelper().BaseParameters(base, currency, type, spotDate)
                builder.Create.Name("YearPeriod").Type(DbType.String).Value(year & period)
            Else
                ' Without a date or period, this falls back to an exact match on currency year
                ' together with base, currency and type.
                sql = sqlCE & GetDBHelper().BaseWithYearWhereSQL()
                builder = GetDBHelper().BaseParameters(year, base, currency, type)
            End If

            Dim results As DataSet = AdoTemplate.ClassicAdoTemplate.DataSetCreateWithParams(CommandType.Text, sql, builder.GetParameters())
            If results.Tables(0).Rows.Count = 0 Then
                GetClosestRate = Nothing
            Else
                ' If several rows share the chosen maximum, the first returned row wins.
                GetClosestRate = BuildDTO(results.Tables(0).Rows(0))
            End If
        End Function

        <CacheResultsByParameterAttribute(_cacheName, _useTypeNameInCacheKey)>
        Public Function GetClosestRate(base As String, currency As String, type As String, spotDate As Date?) As CERateDTO Implements ICERateDAO.GetClosestRate
            ' Passes an empty year and period, so the spot-date branch runs when a date is given
            ' and otherwise an exact match on an empty year.
            Return GetClosestRate(base, String.Empty, currency, type, spotDate, String.Empty)
        End Function

        <CacheResultsByParameterAttribute(_cacheName, _useTypeNameInCacheKey)>
        Public Function GetClosestRate(base As String, year As String, currency As String, type As String) As CERateDTO Implements ICERateDAO.GetClosestRate
            ' Passes no date and no period, so this always takes the exact currency-year branch.
            Return GetClosestRate(base, year, currency, type, Nothing, String.Empty)
        End Function

        <CacheResultsByParameterAttribute(_cacheName, _useTypeNameInCacheKey)>
        Public Function GetClosestRate(base As String, year As String, currency As String, type As String, period As String) As CERateDTO Implements ICERateDAO.GetClosestRate
            ' Takes the period branch when period is non-blank; a blank period falls back to the
            ' exact year match.
            Return GetClosestRate(base, year, currency, type, Nothing, period)
        End Function

#End Region

        ''' <summary>
        ''' Maps a ceratem row by column name and trims trailing spaces from the string keys. The
        ''' rowstamp column is only read when the configured Sage 500 version is 6 or higher.
        ''' </summary>
        Private Function BuildDTO(row As DataRow) As CERateDTO
            Dim rate As New CERateDTO
            With rate
                .Base = row("currency_base").ToString.TrimEnd()
                .Code = row("currency_code").ToString.TrimEnd()
                .Type = row("currency_type").ToString.TrimEnd()
                .Year = row("currency_year").ToString.TrimEnd()
                .ExchangeRate = row("exchange_rate")
                .Period = row("period").ToString.TrimEnd()
            End With
            If SageConfig.Sage500Version >= 6 Then rate.RowStamp = CType(row("rowstamp"), Byte())
            ' A non-blank spot_date holds an integer Julian day, which is converted to a Date;
            ' otherwise SpotDate stays Nothing.
            If Not String.IsNullOrWhiteSpace(row("spot_date")) Then
                rate.SpotDate = APIUtils.FromJulianDate(CInt(row("spot_date")))
            Else
                rate.SpotDate = Nothing
            End If

            Return rate
        End Function

        <CacheResultsByParameterAttribute(_cacheName, _useTypeNameInCacheKey)>
        Public Function Exist(base As String, year As String, currency As String, type As String, spotDate As Date?, period As String) As Boolean Implements ICERateDAO.Exist
            DataAccessed += 1
            Dim sql As String = "select count(*) from " & FullTableName("ceratem") & GetDBHelper().FullWhereSQL()
            Dim builder As IDbParametersBuilder = GetDBHelper().BaseParameters(year, base, currency, type, spotDate, period)
            ' True when at least one row matches all six keys.
            Exist = CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sql, builder.GetParameters())) > 0
        End Function

        Public Function GetRowStamp(year As String, base As String, currency As String, type As String) As Byte() Implements ICERateDAO.GetRowStamp
            Dim cmParameters As IDbParametersBuilder = GetDBHelper().BaseParameters(year, base, currency, type)
            Dim sql As String = "select rowstamp from " & FullTableName("ceratem") & GetDBHelper().FullWhereSQL()
            ' ExecuteScalar returns the rowstamp of the first matching row, cast directly to a
            ' byte array.
            GetRowStamp = DirectCast(AdoTemplate.ExecuteScalar(CommandType.Text, sql, cmParameters.GetParameters), Byte())
        End Function

#End Region

#Region "Change"

        ''' <summary>
        ''' The body is empty; calling this only triggers the attribute's invalidation of the shared
        ''' cache.
        ''' </summary>
        <InvalidateCacheByTypeAttribute(_cacheName)>
        Public Sub InvalidateCache() Implements ICERateDAO.InvalidateCache

        End Sub

        <InvalidateCacheByTypeAttribute(_cacheName)>
        Public Sub Add(ceRate As CERateDTO) Implements ICERateDAO.Add
            Dim cmParameters As IDbParametersBuilder = GetDBHelper().AllParameters(ceRate)
            ' ExchangeRate is added here as a Double next to the helper's parameters; rowstamp is
            ' not part of the insert.
            cmParameters.Create.Name("ExchangeRate").Type(DbType.Double).Value(ceRate.ExchangeRate)
            Dim sql As String = "insert  " & FullTableName("ceratem") &
                                          "(currency_year, currency_type, currency_base, currency_code, spot_date, exchange_rate, period) " &
                                          "values(@Year,@Type,@Base,@Currency,@SpotDate,@ExchangeRate, @Period)"
            AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, cmParameters.GetParameters())
        End Sub


        <InvalidateCacheByTypeAttribute(_cacheName)>
        Public Sub Delete(base As String, year As String, currency As String, type As String, spotDate As Date?, period As String) Implements ICERateDAO.Delete
            ' Every row matching all six keys is removed.
            Dim sql As String = "Delete from " & FullTableName("ceratem") & GetDBHelper().FullWhereSQL()
            Dim cmParameters As IDbParametersBuilder = GetDBHelper().BaseParameters(year, base, currency, type, spotDate, period)
            AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, cmParameters.GetParameters())
        End Sub


        <InvalidateCacheByTypeAttribute(_cacheName)>
        Public Sub Delete(ceRate As CERateDTO) Implements ICERateDAO.Delete
            With ceRate
                ' The DTO's Code is passed as the currency argument.
                Delete(.Base, .Year, .Code, .Type, .SpotDate, .Period)
            End With
        End Sub

#End Region


        Private Property _dbHelper As CERateDBHelper = Nothing
        ''' <summary>
        ''' The helper is built on first use from the base DAO's provider and configuration, then
        ''' reused for the lifetime of this instance.
        ''' </summary>
        Private Function GetDBHelper() As CERateDBHelper
            If _dbHelper Is Nothing Then
                _dbHelper = New CERateDBHelper(DbProvider, SageModule, ProjectConfig, SageConfig)
            End If
            Return _dbHelper
        End Function
    End Class
End Namespace
