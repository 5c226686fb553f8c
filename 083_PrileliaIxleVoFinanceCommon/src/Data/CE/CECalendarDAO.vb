' Reads the cecaldrm calendar table for one named financial calendar. It can say whether any
' period falls after a date, find the latest period on or before a date, or fetch one period by
' year and period code. It can also list the distinct period codes across all calendars. Each
' query is built as SQL text with the calendar name trimmed and single quotes doubled, then run
' through the base AdoTemplate. Full rows are mapped into CECalendarDTO objects by column position
' through the nested row mapper, and dates are compared as yyyyMMdd strings against period_date.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Spring.Data
Imports Spring.Data.Core
Imports Spring.Data.Generic
Imports System.Text
Namespace Data.CE
Public Class CECalendarDAO
    Inherits SageBaseDAO
    Implements ICECalendarDAO

    Protected Sub New()
        MyBase.New(SageModules.FIN)
    End Sub

    Public Function ExistsAfterDate(ByVal fDate As Date, ByVal fincal As String) As Boolean Implements ICECalendarDAO.ExistsAfterDate
        ' An eight-digit yyyyMMdd string sorts the same way as the day it stands for, so the text
        ' comparison against period_date orders by day. Any time of day in fDate is dropped.
        Dim fDateEOW As String = fDate.ToString("yyyyMMdd")
        Dim Sql As String = "select count(*) from " + FullTableName("cecaldrm") + " where calendar = '" + Replace(Trim(fincal), "'", "''") + "' and period_date > '" + fDateEOW + "'"
        ' COUNT(*) comes back as an object, and CInt turns it into an integer; any count above
        ' zero means at least one later period exists.
        Return CInt(AdoTemplate.ExecuteScalar(System.Data.CommandType.Text, Sql)) > 0
    End Function

    Public Function FirstBeforeDate(ByVal fDate As Date, ByVal fincal As String) As CECalendarDTO Implements ICECalendarDAO.FirstBeforeDate
        Dim fDateEOW As String = fDate.ToString("yyyyMMdd")
        ' The <= keeps a period dated exactly on fDate, and the descending sort puts the latest
        ' qualifying period first.
        Dim Sql As String = "select * from " + FullTableName("cecaldrm") + " where calendar = '" + Replace(Trim(fincal), "'", "''") + "' and period_date <= '" + fDateEOW + "' order by period_date DESC"

        ' Every matching row is read and mapped, but only the first one is used.
        Dim Row As IList(Of CECalendarDTO) = AdoTemplate.QueryWithRowMapper(Of CECalendarDTO)(CommandType.Text, Sql, New CECalendarDTORowMapper(Of CECalendarDTO)())
        If Not Row Is Nothing AndAlso Row.Count > 0 Then
            Return CType(Row(0), CECalendarDTO)
        Else
            Return Nothing
        End If
    End Function
    Public Function FindPeriod(ByVal sPeriod As String, ByVal sYear As String, ByVal fincal As String) As CECalendarDTO Implements ICECalendarDAO.FindPeriod
        Dim Sql As String

        ' Only fincal is trimmed; sYear and sPeriod are matched exactly as passed, so any padding
        ' must match the stored values.
        Sql = "select * from " + FullTableName("cecaldrm") + " where calendar = '" + Replace(Trim(fincal), "'", "''") + "' and calendar_year = '" + Replace(sYear, "'", "''") + "' and calendar_period = '" + Replace(sPeriod, "'", "''") + "' order by period_date DESC"

        ' A period missing from the calendar gives Nothing, which the caller reports; several
        ' matches raise.
        Try
            Return AdoTemplate.QueryForObject(Of CECalendarDTO)(CommandType.Text, Sql, New CECalendarDTORowMapper(Of CECalendarDTO)())
        Catch ex As Spring.Dao.EmptyResultDataAccessException
            Return Nothing
        End Try
    End Function
    Public Function PeriodList() As List(Of String) Implements ICECalendarDAO.PeriodList
        Dim Sql As String
        ' Reads across every calendar in the table, so a period code used by several calendars
        ' appears only once.
        Sql = String.Format("select distinct calendar_period from {0} order by calendar_period", FullTableName("cecaldrm"))
        Return CType(AdoTemplate.QueryWithRowMapperDelegate(Of String)(CommandType.Text, Sql, Function(dataReader As IDataReader, rowNum As Integer) _
                            dataReader.GetString(0)), List(Of String))
    End Function


    Private Class CECalendarDTORowMapper(Of T As {CECalendarDTO})
        Implements IRowMapper(Of CECalendarDTO)

        ''' <summary>
        ''' Fields are read by ordinal from select *, so the table's columns must come in the order
        ''' calendar, year, period, dupe, date, time, description. A NULL in any of them makes
        ''' GetString throw.
        ''' </summary>
        Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As CECalendarDTO Implements Spring.Data.Generic.IRowMapper(Of CECalendarDTO).MapRow
            Return New CECalendarDTO() With {
                .Calendar = reader.GetString(0),
                .CalendarYear = reader.GetString(1),
                .CalendarPeriod = reader.GetString(2),
                .CalendarDupe = reader.GetString(3),
                .PeriodDate = reader.GetString(4),
                .PeriodTime = reader.GetString(5),
                .CalendarDescription = reader.GetString(6)}
        End Function
    End Class

End Class
End Namespace
