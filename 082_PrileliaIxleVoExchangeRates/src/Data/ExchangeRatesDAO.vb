' Data access for exchange rates. Download runs a range query and maps each row, the currency
' lookups read distinct values from the cencurm and ceratem tables, and single-rate reads and
' deletes go to CERateDAO with a six-part key. Periods are converted in both directions:
' ConvertExRatePeriod.ConvertTo turns a caller's period into its stored form before any query or
' key lookup, and ConvertFrom turns stored periods back on returned rows. Saving goes through the
' MasterCodeDAO base, which calls InsertRow; the base currency record is written with a new rate
' when it does not yet exist, and CERateDAO's cache is cleared after each save.
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Spring.Data.Generic
Imports Prilelia.API.Framework.Exceptions

Namespace Data

Public Class ExchangeRatesDAO
    Inherits MasterCodeDAO(Of ExchangeRateDTO, ExchangeRateDTO)
    Implements IExchangeRatesDAO

    ''' <summary>
    ''' Serves GetData and Delete and holds the cache that Save clears, so it must be assigned
    ''' before any of them is called.
    ''' </summary>
    Public Property CERateDAO As ICERateDAO

    ''' <summary>
    ''' Writes the base currency record in InsertRow when a new rate arrives with BaseExists false.
    ''' </summary>
    Public Property CECurrencyDAO As ICECurrencyDAO

    Public Sub New()
        MyBase.New(SageModules.Finance)
    End Sub

    Protected Overrides Function CreateBrowseQueryBuilder() As MasterDataQueryBuilderBase
        ' Download casts this back to DownloadRangesQueryBuilder to reach the BuildQuery overload
        ' that takes the ranges.
        Return CreateQueryBuilder(Of DownloadRangesQueryBuilder)
    End Function

    Protected Overrides Function CreateExistsQueryBuilder() As MasterDataExistsQueryBuilderBase
        Throw New NotImplementedException()
    End Function

    Protected Overrides Function CreateMapper() As IRowMapper(Of ExchangeRateDTO)
        Throw New NotImplementedException()
    End Function

    Protected Overrides Function CreateBrowseMapper() As IRowMapper(Of ExchangeRateDTO)
        Throw New NotImplementedException()
    End Function

    Public Function Download(exchangeRateDownloadRanges As ExchangeRateDownloadRanges) As List(Of ExchangeRateDTO) Implements IExchangeRatesDAO.Download
        With exchangeRateDownloadRanges
            ' Both bounds are replaced in place with their stored form before the builder reads
            ' them from the same object; ExchangeRateMapper converts returned periods the other
            ' way.
            .FromPeriod = CStr(New ConvertExRatePeriod().ConvertTo(.FromPeriod))
            .ToPeriod = CStr(New ConvertExRatePeriod().ConvertTo(.ToPeriod))
        End With

        Dim sql As String = CType(CreateBrowseQueryBuilder(), DownloadRangesQueryBuilder).BuildQuery(exchangeRateDownloadRanges)
        Return AdoTemplate.QueryWithRowMapper(CommandType.Text, sql, New ExchangeRateMapper())
    End Function

    Public Function GetCurrencyTypes() As List(Of CurrencyTypeDTO) Implements IExchangeRatesDAO.GetCurrencyTypes
        Dim currencyTypeDTOs As New List(Of CurrencyTypeDTO)
        ' distinct applies to the pair, so one currency type can come back several times with
        ' different descriptions, including a blank one.
        Dim sql As String = "select distinct currency_type, type_desc from " & FullTableName("cencurm")

        Dim rows = AdoTemplate.ClassicAdoTemplate.DataSetCreate(CommandType.Text, sql)
        If rows.Tables(0).Rows.Count > 0 Then
            For Each row As DataRow In rows.Tables(0).Rows
                Dim dto As New CurrencyTypeDTO With {
        .CurrencyType = CStr(row(0)),
        .Description = CStr(row(1))
    }
                currencyTypeDTOs.Add(dto)
            Next
        End If
        ' For each row with a description, every row of the same type with a blank description is
        ' marked for removal. Example: (A, Spot), (A, blank), (B, blank) marks only (A, blank),
        ' leaving (A, Spot) and (B, blank). A type whose descriptions are all blank is kept.
        Dim currencyTypeDTOsWithoutBlank As New List(Of CurrencyTypeDTO)
        For Each ctDTO In currencyTypeDTOs
            If Not String.IsNullOrWhiteSpace(ctDTO.Description) Then
                Dim ctDTOs = currencyTypeDTOs.FindAll(Function(x As CurrencyTypeDTO) x.CurrencyType = ctDTO.CurrencyType And String.IsNullOrWhiteSpace(x.Description))
                currencyTypeDTOsWithoutBlank.AddRange(ctDTOs)
            End If
        Next
        ' The marked rows are the instances held in currencyTypeDTOs, so they are matched even
        ' when one was marked more than once.
        currencyTypeDTOs.RemoveAll(Function(x As CurrencyTypeDTO) currencyTypeDTOsWithoutBlank.Contains(x))
        Return currencyTypeDTOs
    End Function

    Public Function GetCurrencyCodes() As List(Of CurrencyCodeDTO) Implements IExchangeRatesDAO.GetCurrencyCodes
        Try
            Dim currencyCodeDTOs As New List(Of CurrencyCodeDTO)
            Dim sql As String = "select distinct currency_code, currency_desc from " & FullTableName("cencurm")

            Dim rows = AdoTemplate.ClassicAdoTemplate.DataSetCreate(CommandType.Text, sql)
            If rows.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In rows.Tables(0).Rows
                    Dim dto As New CurrencyCodeDTO With {
        .CurrencyCode = CStr(row(0)),
        .Description = CStr(row(1))
            }
                    currencyCodeDTOs.Add(dto)
                Next
            End If
            Return currencyCodeDTOs
        Catch ex As Exception
            Throw
        End Try

    End Function

    Public Function GetCurrencyYears() As List(Of String) Implements IExchangeRatesDAO.GetCurrencyYears
        Try
            Dim currencyYears As New List(Of String)
            Dim sql As String = "select currency_year from  " & FullTableName("ceratem") & " group by currency_year"

            Dim rows = AdoTemplate.ClassicAdoTemplate.DataSetCreate(CommandType.Text, sql)
            ' The blank entry goes first and only when a year exists, so an empty table returns an
            ' empty list rather than a lone blank.
            If rows.Tables(0).Rows.Count > 0 Then
                currencyYears.Add("") 'Add Blank line.
                For Each row As DataRow In rows.Tables(0).Rows
                    currencyYears.Add(CStr(row(0)))
                Next
            End If
            Return currencyYears
        Catch ex As Exception
            Throw
        End Try

    End Function

    Private Function BuildDTOForGetBaseCurrencies(row As DataRow) As ExchangeRateDTO
        Dim dto As New ExchangeRateDTO
        Try
            dto.Base = row.Item("currency_base").ToString().TrimEnd
            Return dto
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Overrides Function GetData(dto As ExchangeRateDTO) As ExchangeRateDTO
        ' The period is converted to its stored form for the key, and the result's period is
        ' converted back before wrapping. If CERateDAO finds no row, the method returns Nothing.
        Dim periodCECurRateDTO = CERateDAO.GetData(dto.Base, dto.Year, dto.Code, dto.Type, dto.SpotDate, CStr(New ConvertExRatePeriod().ConvertTo(dto.Period)))
        If periodCECurRateDTO Is Nothing Then
            Return Nothing
        End If
        periodCECurRateDTO.Period = CStr(New ConvertExRatePeriod().ConvertFrom(periodCECurRateDTO.Period))
        Return New ExchangeRateDTO(periodCECurRateDTO)
    End Function

    Protected Overrides Function InsertRow(tableName As String, masterTableDTO As ExchangeRateDTO, changedFields As MasterTablesUpdateResults) As Boolean

        'If this is a currency base record, then need to make sure it's currency record exists on cencurm before inserting 
        Dim insertOk As Boolean = MyBase.InsertRow(tableName, masterTableDTO, changedFields)

        ' The base insert runs first. The base currency is handled only when the row went to
        ' ceratem. With BaseExists false, a BaseRecordDTO is required and saved. The returned flag
        ' is still the base insert's.
        If tableName = MasterTableName Then
            'always have to insert into both cencurm AND ceratem 
            If Not masterTableDTO.BaseExists Then
                If masterTableDTO.BaseRecordDTO Is Nothing Then
                    Throw New ServiceException("Attempted to save currency base record without the record being initialised")
                End If

                CECurrencyDAO.Save(masterTableDTO.BaseRecordDTO)
            End If
        End If

        Return insertOk
    End Function

    Public Overrides Sub Delete(code As String)
        Throw New NotImplementedException()
    End Sub

    Public Overrides Sub Delete(dto As ExchangeRateDTO)
        With dto
            ' Uses the same six-part key as GetData, with the period converted to its stored form.
            CERateDAO.Delete(.Base, .Year, .Code, .Type, .SpotDate, CStr(New ConvertExRatePeriod().ConvertTo(.Period)))
        End With
    End Sub

    Protected Overrides Function CreateQueryBuilder() As MasterDataExtQueryBuilderBase
        Throw New NotImplementedException()
    End Function

    Public Function CountAll() As Integer Implements IExchangeRatesDAO.CountAll
        Dim sql As String = "select count(*) from " & FullTableName("ceratem")

        Return CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sql))
    End Function

    Protected Overrides ReadOnly Property MasterTableName() As String
        Get
            ' InsertRow compares tableName with this value to decide when the base currency must
            ' also be written.
            Return FullTableName("ceratem")
        End Get
    End Property

    Public Overrides Sub Save(masterTableDTO As ExchangeRateDTO)
        MyBase.Save(masterTableDTO)
        ' Runs after the base save, so CERateDAO keeps no cached rates from before the change.
        CERateDAO.InvalidateCache()
    End Sub

    Protected Overrides Function CreateDBHelper() As MasterDBHelper(Of ExchangeRateDTO)
        Return New CERateDBHelper
    End Function

    Private Class ExchangeRateMapper : Implements IRowMapper(Of ExchangeRateDTO)

        Public Function MapRow(reader As IDataReader, rowNum As Integer) As ExchangeRateDTO Implements IRowMapper(Of ExchangeRateDTO).MapRow
            ' The reader supplied by AdoTemplate must be a NullMappingDataReader. Any other reader
            ' type makes this cast throw InvalidCastException.
            Dim nullMappingReader As API.Framework.Data.NullMappingDataReader = CType(reader, API.Framework.Data.NullMappingDataReader)
            Dim rateDTO As New ExchangeRateDTO
            With rateDTO
                .Base = nullMappingReader.GetString("currency_base")
                .Type = nullMappingReader.GetString("currency_type")
                .Year = nullMappingReader.GetString("currency_year")
                .Code = nullMappingReader.GetString("currency_code")
                .ExchangeRate = nullMappingReader.GetDouble("exchange_rate")
                ' spot_date holds a Julian day number as text. A blank value leaves SpotDate as
                ' Nothing instead of reaching CInt.
                If Not String.IsNullOrWhiteSpace(nullMappingReader.GetString("spot_date")) Then
                    .SpotDate = APIUtils.FromJulianDate(CInt(nullMappingReader.GetString("spot_date")))
                Else
                    .SpotDate = Nothing
                End If
                ' Reverses the ConvertTo step that Download applies to the range bounds.
                .Period = CStr(New ConvertExRatePeriod().ConvertFrom(nullMappingReader.GetString("period")))
                .Description = nullMappingReader.GetString("currency_desc")
                .Frequency = nullMappingReader.GetString("frequency")
            End With
            Return rateDTO
        End Function
    End Class

End Class

End Namespace
