''' <summary>
''' Provides extension methods to String
''' </summary>
Public Module StringExtensions

    ''' <summary>
    ''' Only Nothing is replaced; an empty string is returned as it is.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function GetValueOrDefault(ByVal Str As String, ByVal defaultValue As String) As String

        If Str Is Nothing Then
            Return defaultValue
        Else
            Return Str
        End If

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function GetValueOrDefault(ByVal Str As String) As String

        If Str Is Nothing Then
            Return String.Empty
        Else
            Return Str
        End If

    End Function
    ''' <summary>
    ''' Returns the value, or today's date if there is no value
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function GetDefaultValue(ByVal value As DateTime?) As DateTime

        ' With no value, the result is today's local date at midnight, so it depends on the
        ' machine clock and time zone.
        If value.HasValue Then
            Return value.Value
        Else
            Return DateTime.Now.Date
        End If

    End Function
    ''' <summary>
    ''' returns true if value is numeric
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function IsNumeric(ByVal value As String) As Boolean
        ' Only whole numbers in Integer range count, so "3.5" and "3000000000" both return False.
        Dim numericValue As Integer
        Return Integer.TryParse(value, numericValue)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function IsDecimalNumber(ByVal value As String) As Boolean
        ' Parsing follows the current culture's decimal and group separators.
        Dim numericValue As Decimal
        Return Decimal.TryParse(value, numericValue)
    End Function
    ''' <summary>
    ''' If Y - value True
    ''' </summary>
    ''' <param name="value">value</param>
    ''' <returns>boolean value</returns>
    ''' <remarks>If value is null or not Y or N - value False</remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function ConvertToBoolean(ByVal value As String) As Boolean
        Dim ret As Boolean
        ' Only "Y" in either case gives True. Nothing, "N" and any other text give False.
        If value IsNot Nothing AndAlso value.ToUpper = "Y" Then
            ret = True
        Else
            ret = False
        End If
        Return ret
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function IsYOrNValue(ByVal value As String) As Boolean
        If value.ToUpper = "N" Then Return True
        If value.ToUpper = "Y" Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Replace enter characters with environment.newline.
    ''' </summary>
    ''' <param name="value">string to do replace on</param>
    ''' <returns>string with new lines added</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function ReplaceNewLineCharacter(ByVal value As String) As String

        ' Every line ending becomes Environment.NewLine: CR LF, a lone CR and a lone LF each count
        ' as one, e.g. "a" CR LF "b" CR "c" LF "d" gives three line breaks.
        Dim newLineChar As Char = Convert.ToChar(&HA)
        Dim carriageReturnChar As Char = Convert.ToChar(&HD)

        Dim sb As New System.Text.StringBuilder
        For charCounter As Integer = 0 To value.Length - 1
            If value(charCounter) = carriageReturnChar Then
                'If found a char(13), look at next char to see if it's a char(10), if so need to ignore it
                If charCounter < value.Length - 1 AndAlso value(charCounter + 1) = newLineChar Then
                    ' Skipping the LF here stops a CR LF pair from producing two line breaks.
                    charCounter += 1
                End If
                sb.Append(Environment.NewLine)
            ElseIf value(charCounter) = newLineChar Then
                'If found a char(10) - newline, check to see that it's not char(13) followed by a char(10)
                If (charCounter > 0 AndAlso value(charCounter - 1) <> carriageReturnChar) OrElse (charCounter = 0) Then
                    sb.Append(Environment.NewLine)
                End If
            Else
                sb.Append(value(charCounter))
            End If
        Next charCounter

        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Return an empty string or source with the first char in upper case
    ''' </summary>
    ''' <param name="source"></param>   
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function ToUpperFirstLetter(ByVal source As String) As String
        ' Null and empty both give an empty string, never Nothing.
        If String.IsNullOrEmpty(source) Then
            Return String.Empty
        Else
            Dim characters() As Char = source.ToCharArray
            ' Only the first character changes, e.g. "abc" becomes "Abc" and "aBC" becomes "ABC".
            characters(0) = Char.ToUpper(characters(0))
            Return New String(characters)
        End If
    End Function

End Module
