Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.API.Framework.QueryBuilder.Enums
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Data

    ''' <summary>
    ''' The rates of the download: ceratem rows with the description and frequency of their
    ''' currency (cencurm), within the ranges given; a blank bound leaves that side open.
    ''' </summary>
    Public Class DownloadRangesQueryBuilder
        Inherits MasterDataQueryBuilderBase

        ''' <summary>
        ''' Set by BuildQuery(ranges) and read by AddWhereConditions. It keeps the last ranges, so a
        ''' later direct BuildQuery(True) reuses them.
        ''' </summary>
        Private _ranges As ExchangeRateDownloadRanges

        Protected Overrides ReadOnly Property MainTableName() As String
            Get
                Return "ceratem"
            End Get
        End Property

        Public Overrides ReadOnly Property KeyColumn() As String
            Get
                Return "currency_code"
            End Get
        End Property

        ''' <summary>
        ''' The field must be set before the base pipeline runs, because the pipeline calls the
        ''' AddWhereConditions override.
        ''' </summary>
        Public Overloads Function BuildQuery(ranges As ExchangeRateDownloadRanges) As String
            _ranges = ranges
            Return BuildQuery(True)
        End Function

        Protected Overrides Sub JoinMasterTables()
            ' A left join keeps rates whose currency has no cencurm row. For those, currency_desc
            ' and frequency come back null. The join pairs currency_base, and the loop adds year,
            ' code and type, each matched by the same name.
            Dim currency As New JoinClause(JoinType.LeftJoin, FullTableNameFunc("cencurm"), "currency_base", Comparison.Equals, MainTableFullName(), "currency_base")
            For Each column In {"currency_year", "currency_code", "currency_type"}
                currency.ColumnList.Add(New JoinColumn(column, column))
            Next
            AddJoin(currency)
        End Sub

        Protected Overrides Sub AddColumns()
            Dim rate = MainTableFullName()
            ' The rate columns are qualified with the main table because cencurm holds the same
            ' currency column names. Without the prefix they would be ambiguous.
            SelectColumns({"currency_base", "currency_type", "currency_year", "currency_code", "exchange_rate", "spot_date", "period"}.Select(Function(c) rate & "." & c).
                          Concat({FullTableNameFunc("cencurm") & ".currency_desc", FullTableNameFunc("cencurm") & ".frequency"}))
        End Sub

        Protected Overrides Sub AddWhereConditions()
            ' With no ranges, no condition is added and every rate is returned.
            If _ranges Is Nothing Then Return
            With _ranges
                AddRange("currency_base", .FromBase, .ToBase)
                AddRange("currency_code", .FromCode, .ToCode)
                AddRange("currency_type", .FromType, .ToType)
                AddRange("currency_year", .FromYear, .ToYear)
                AddRange("period", .FromPeriod, .ToPeriod)
                ' Spot dates are compared in the string form SpotDateString produces. A missing
                ' date passes Nothing, which AddRange treats as an open side.
                AddRange("spot_date", If(.FromSpotDate.HasValue, CERateDBHelper.SpotDateString(.FromSpotDate), Nothing),
                         If(.ToSpotDate.HasValue, CERateDBHelper.SpotDateString(.ToSpotDate), Nothing))
            End With
        End Sub

        Private Sub AddRange(column As String, fromValue As String, toValue As String)
            ' Both bounds are inclusive. For example, FromCode "EUR" with a blank ToCode adds only
            ' currency_code >= 'EUR'.
            If Not String.IsNullOrWhiteSpace(fromValue) Then AddWhere(MainTableFullName() & "." & column, Comparison.GreaterOrEquals, fromValue)
            If Not String.IsNullOrWhiteSpace(toValue) Then AddWhere(MainTableFullName() & "." & column, Comparison.LessOrEquals, toValue)
        End Sub

        Public Overrides Sub AddOrderBy()
            ' Sorts ascending by base, type, year, code, period and spot date, in that order,
            ' which is not the order of the selected columns.
            For Each column In {"currency_base", "currency_type", "currency_year", "currency_code", "period", "spot_date"}
                AddOrderBy(MainTableFullName() & "." & column, Sorting.Ascending)
            Next
        End Sub

    End Class

End Namespace
