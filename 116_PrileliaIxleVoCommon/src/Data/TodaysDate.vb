' Reads the database server's current date and time once and reuses it until a caller forces a
' reload. LoadDate queries the server, through the sysdirm table and the ODBC now function on
' Oracle and with GetDate otherwise. It keeps the timestamp and derives the date at midnight from
' it. FullDate and FullDateTime share that state, so forcing either one refreshes both.
Namespace Data
Public Class TodaysDate
    Inherits SageBaseDAO
    Implements ITodaysDate

    Public Function FullDate() As Date Implements ITodaysDate.FullDate
        Return FullDate(False)
    End Function

    Public Function FullDate(ByVal forceLoad As Boolean) As Date Implements ITodaysDate.FullDate
        LoadDate(forceLoad)
        Return _fullDate
    End Function

    Public Sub New()
        MyBase.New(0)
    End Sub

    Private _dateLoaded As Boolean = False
    Private _fullDateTime As Date
    Public Function FullDateTime() As Date Implements ITodaysDate.FullDateTime

        Return FullDateTime(False)

    End Function

    Public Function FullDateTime(ByVal ForceLoad As Boolean) As Date Implements ITodaysDate.FullDateTime

        LoadDate(ForceLoad)
        Return _fullDateTime

    End Function

    Private Sub LoadDate(ByVal ForceLoad As Boolean)
        If _dateLoaded = False Or ForceLoad Then
            Dim dt As DataTable

            If IsOracle Then
                ' Needs at least one row in sysdirm; DISTINCT collapses the rows to a single
                ' timestamp.
                dt = AdoTemplate.ClassicAdoTemplate.DataTableCreate(CommandType.Text, "select distinct {fn now()} from " & FullTableName("sysdirm"))
                _fullDateTime = dt.Rows(0)(0)
            Else
                dt = AdoTemplate.ClassicAdoTemplate.DataTableCreate(CommandType.Text, "select GetDate()")
                _fullDateTime = dt.Rows(0)(0)
            End If
            _fullDate = New Date(_fullDateTime.Year, _fullDateTime.Month, _fullDateTime.Day)
            _dateLoaded = True
        End If
    End Sub

    Dim _fullDate As Date
End Class
End Namespace
