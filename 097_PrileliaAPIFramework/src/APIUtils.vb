Imports Spring.Context
Imports Prilelia.DTO.Base
Imports Prilelia.API.Framework.Validation

Public Class APIUtils

    ' Common function to Test if value is a blank or whitespace string
    Public Shared Function IsBlank(ByVal str As String) As Boolean
        ' Nothing counts as blank, and Trim makes an all-whitespace string such as "   " blank
        ' too.
        If (str Is Nothing) Then
            Return True
        End If
        Return str.Trim() = String.Empty
    End Function

    ' Common function to merge two arrays
    Public Shared Function MergeArrays(Of T)(ByVal array1() As T, ByVal array2() As T) As T()
        ' VB array bounds are upper indexes, so the length is the sum of both lengths. Lengths
        ' 2 and 3 give bound 4, which is five slots; two empty arrays give bound -1, which is
        ' an empty array.
        Dim mergedArray(array1.Length + (array2.Length - 1)) As T
        array1.CopyTo(mergedArray, 0)
        array2.CopyTo(mergedArray, array1.Length)
        Return mergedArray
    End Function
    Public Shared Function MergeArrays(ByVal array1() As String, ByVal array2() As Object) As Object()
        ' Array covariance lets the String array be passed as Object, so the result is an
        ' Object array.
        Return MergeArrays(Of Object)(array1, array2)
    End Function

    ' Common function to handle NULL value, 20080206
    Public Shared Function StrBlkIfNull(ByRef fld As Object) As String
        StrBlkIfNull = ""
        ' Only DBNull maps to blank; any other value must convert to String, and trailing
        ' spaces are removed.
        If Convert.IsDBNull(fld) Then
            StrBlkIfNull = ""
        Else
            StrBlkIfNull = CType(fld, String).TrimEnd
        End If
    End Function

    ''' <summary>
    ''' Rounds a number to a specified number of decimal 
    ''' places using AwayFromZero, public to be tested
    ''' 
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="decimalPlaces"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function NewRound(ByVal value As Double, ByVal decimalPlaces As Integer) As Double
        ' AwayFromZero sends midpoints outward: 2.5 to 0 places gives 3 and -2.5 gives -3,
        ' where the default banker's rounding would give 2 and -2.
        Return Math.Round(value, decimalPlaces, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Checks if a number is zero
    ''' </summary>
    ''' <param name="num"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsZero(ByVal num As Double)
        ' Values within 1E-10 of zero count as zero, which absorbs floating-point residue such
        ' as 0.1 + 0.2 - 0.3.
        Return Math.Abs(num) < 1.0E-10
    End Function

    ''' <summary>
    ''' Checks if a number is not longer than the allowed Decimal Place
    ''' </summary>
    ''' <param name="val"></param>
    ''' <param name="allowedDp"></param>
    ''' <returns>
    ''' Boolean     True if number of decimal place is less than
    '''             the allowed decimal place
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function NotMoreThanDecimalPlace(ByVal val As Double, ByVal allowedDp As Integer)
        ' Scale by 10^allowedDp and test for a whole number. 1.25 with 2 places gives 125, so
        ' True; 1.255 gives about 125.5, so False.
        Dim retVal As Decimal = CDec(val) * CDec(10 ^ allowedDp)
        Return retVal = Int(retVal)
    End Function

    ''' <summary>
    ''' Returns a date which serves as the basis for calculating Julian
    ''' dates. Days are counted from December 31-1899
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function JulianBaseDate() As Date
        ' Day numbers count from here, so 1 January 1900 is day 1.
        Return New Date(1899, 12, 31)
    End Function

    ''' <summary>
    ''' Converts a date to a Julian Date
    ''' </summary>
    ''' <param name="dDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Shared Function JulianDate(ByVal dDate As Date) As Integer
        ' DateDiff with "d" counts calendar-day boundaries and ignores the time of day. Dates
        ' before the base give negative numbers.
        Return DateDiff("d", JulianBaseDate(), dDate)
    End Function
    ''' <summary>
    ''' This function calculates the date from the Julian date
    ''' </summary>
    ''' <param name="julianDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FromJulianDate(ByVal julianDate As Integer) As Date
        ' This is the inverse of JulianDate: 1 gives 1 January 1900 and 0 gives 31 December
        ' 1899.
        Return JulianBaseDate.AddDays(julianDate)
    End Function

    Friend Shared Function BuildGroupMessage(ByVal id As String, ByVal parameters() As String, ByVal messageSource As IMessageSource) As String
        Try
            ' Any lookup failure returns placeholder text instead of throwing, so building an
            ' error message cannot itself raise.
            Return messageSource.GetMessage(id, parameters)
        Catch e As System.Exception
            Return "(GroupMessageNotFound)"
        End Try
    End Function

    Public Shared Sub CopyErrorDTOList(ByRef springErrorList As List(Of DTOErrorMessage),
                                       ByVal externalErrorList As List(Of ErrorMessageDTO), ByVal messageSource As IMessageSource)
        ' Mapped entries are appended in input order, and anything already in
        ' externalErrorList is kept.
        For Each dtoErrorMessage As DTOErrorMessage In springErrorList
            ' A new mapper is built for each message, with no logger.
            Dim messageMapper As New MessageMapper With {
                .Logger = Nothing, .MessageSource = messageSource
            }
            Dim errorDTO As ErrorMessageDTO = messageMapper.CreateErrorDTO(dtoErrorMessage)
            externalErrorList.Add(errorDTO)
        Next
    End Sub

    ''' <summary>
    ''' Returns the existing string in single quote
    ''' This is useful for building SQL Query statement
    ''' with string values where single-quote is required
    ''' for the DataSource
    ''' </summary>
    ''' <param name="source">string to be converted to literal</param>
    ''' <returns>string literal single quoted </returns>
    ''' <remarks></remarks>
    Public Shared Function Literal(ByVal source As String) As String
        ' Nothing becomes '' and embedded quotes are doubled, so it's becomes 'it''s'.
        Return "'" & If(source, String.Empty).Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Returns the existing array of strings in single quote
    ''' This is useful for building SQL Query statement
    ''' with string values where single-quote is required
    ''' for the DataSource
    ''' </summary>
    ''' <param name="source">array of string to be converted to literal</param>
    ''' <returns>array of string literal single quoted </returns>
    ''' <remarks></remarks>
    Public Shared Function Literal(ByVal source As String()) As String()
        ' A Nothing array gives Nothing, not an empty array.
        If source Is Nothing Then
            Return Nothing
        Else
            Return _
                (From additionFieldName As String In source Select Literal(additionFieldName)).ToList().ToArray()
        End If
    End Function
End Class
