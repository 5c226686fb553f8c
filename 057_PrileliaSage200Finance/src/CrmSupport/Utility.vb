' Parsing helpers that turn CRM text values into integers and dates, returning Nothing or a
' default instead of throwing when the text doesn't parse.
Imports Sage.Accounting.SalesLedger
Imports System.Reflection
Imports System.ComponentModel
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.DTO.Base

Namespace CrmSupport
    Public Module Utility

        Public Function ConverToInteger(value As String) As Integer?
            Dim returnInt As Integer
            If (Integer.TryParse(value, returnInt)) Then
                Return returnInt
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Parsed values found in ignoreList also give Nothing, e.g. "0" with {0} returns Nothing
        ''' while "7" returns 7.
        ''' </summary>
        Public Function ConverToInteger(value As String, ignoreList As IEnumerable(Of Integer)) As Integer?
            Dim returnInt As Integer
            If (Integer.TryParse(value, returnInt) AndAlso Not ignoreList.Contains(returnInt)) Then
                Return returnInt
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Never returns Nothing, e.g. "abc" with default 0 returns 0.
        ''' </summary>
        Public Function ConverToInteger(value As String, defaultValue As Integer) As Integer
            Dim returnInt As Integer
            If (Integer.TryParse(value, returnInt)) Then
                Return returnInt
            Else
                Return defaultValue
            End If

        End Function

        ''' <summary>
        ''' Parsing follows Date.TryParse with the current culture; unparsable or null text gives
        ''' Nothing.
        ''' </summary>
        Public Function ConverToDate(value As String) As Date?
            Dim returnDate As Date
            If (Date.TryParse(value, returnDate)) Then
                Return returnDate
            End If
            Return Nothing
        End Function

    End Module
End Namespace
