' Extends Spring's null-mapping data reader so that reads by column name return fixed defaults
' instead of failing on empty columns, and remove trailing whitespace from text. Each typed getter
' gets its raw value from GetFieldValue, which reads through the base Item. Each getter maps a
' Nothing value to its type's default: empty string, the 1899 date, zero, False, Nothing or an
' empty array. The overridden Item property uses the column's .NET type to pick a default for
' DBNull. Every read sets LastFieldNotNull, so callers must check it straight after the read it
' describes, because the next read overwrites it.
#Region " Imports "

Imports System.Data
Imports System.Text
Imports Spring.Data.Support
Imports Prilelia.API.Types
Imports Prilelia.API.Framework.Exceptions
Imports Spring.Core
Imports Common.Logging

#End Region

Namespace Data

    'Customised NullMappingDataReader
    Public Class NullMappingDataReader
        Inherits Spring.Data.Support.NullMappingDataReader
        Implements INullMappingDataReader

#Region " New "

        ''' <summary>
        ''' Value returned by GetDate, and by Item for a DateTime column, when the column holds no
        ''' value.
        ''' </summary>
        Private ReadOnly _nullDate As DateTime = #12/30/1899#

#End Region

#Region " Properties "

        Private _LastFieldNotNull As Boolean
        ''' <summary>
        ''' True when the most recent read found a value and False when it used a default. It is
        ''' shared by all getters, so it only ever describes the last column read.
        ''' </summary>
        Public Property LastFieldNotNull() As Boolean
            Get
                Return _LastFieldNotNull
            End Get
            Set(ByVal value As Boolean)
                _LastFieldNotNull = value
            End Set
        End Property

#End Region

#Region " Public Methods "

        Public Overrides Function GetString(i As Integer) As String
            'This trap gets rid of the trailing white space at the end of the AS4 strings
            Return MyBase.GetString(i).TrimEnd()
        End Function

        ''' <summary>
        ''' Wraps any exception from the base lookup in a DataMappingException carrying the column
        ''' name, so a bad column name can be traced to its field. This calls MyBase.Item, so the
        ''' overridden Item below is not used here.
        ''' </summary>
        Private Function GetFieldValue(fieldName As String) As Object
            Try
                Return MyBase.Item(fieldName)
            Catch ex As Exception
                Throw New DataMappingException(fieldName, ex)
            End Try
        End Function

        Public Overloads Function GetString(name As String) As String Implements INullMappingDataReader.GetString
            Dim value As Object = GetFieldValue(name)

            Try
                'Must handle null values here or get an error. Change to empty string
                If value Is Nothing Then
                    ' An empty string cannot be told apart from a real empty value, so
                    ' LastFieldNotNull is the only way a caller can tell them apart.
                    LastFieldNotNull = False
                    Return String.Empty
                Else
                    LastFieldNotNull = True
                    ' Trailing whitespace is trimmed here as well, so text columns read by name or
                    ' by position come back the same way.
                    Return value.ToString.TrimEnd()
                End If
            Catch ex As Exception
                Throw New Exception("Error converting GetString field to string:" & name, ex)
            End Try
        End Function

        Public Overloads Function GetDate(name As String) As DateTime Implements INullMappingDataReader.GetDate
            Dim value As Object = GetFieldValue(name)
            Try
                'Must handle null values here or get an error. Change to the null date
                If value Is Nothing Then
                    LastFieldNotNull = False
                    Return _nullDate
                Else
                    LastFieldNotNull = True
                    ' CDate accepts dates and date strings. A value it cannot convert throws, and
                    ' the catch wraps that error with the column name.
                    Return CDate(value)
                End If
            Catch ex As Exception
                Throw New Exception("Error converting GetString field to date:" & name, ex)
            End Try
        End Function

        Public Overloads Function GetNullableOfDate(name As String) As Date? Implements INullMappingDataReader.GetNullableOfDate
            Dim value As Object = GetFieldValue(name)

            Try
                'Must handle null values here or get an error. Change to Nothing
                If value Is Nothing Then
                    LastFieldNotNull = False
                    ' Inside a Date? function this returns a Nullable with no value, not the 1899
                    ' date that GetDate uses.
                    Return Nothing
                Else
                    LastFieldNotNull = True
                    Return CType(value, Date)
                End If
            Catch ex As Exception
                Throw New Exception("Error converting GetString field to date:" & name, ex)
            End Try
        End Function

        Public Overloads Function GetDouble(name As String) As Double Implements INullMappingDataReader.GetDouble
            Dim value As Object = GetFieldValue(name)

            Try
                'Must handle null values here or get an error. Change to zero
                If value Is Nothing Then
                    LastFieldNotNull = False
                    Return 0
                Else
                    LastFieldNotNull = True
                    ' CDbl widens numeric types. For example, a Decimal 12.5 becomes 12.5. Strings
                    ' are parsed using the current culture.
                    Return CDbl(value)
                End If
            Catch ex As Exception
                Throw New Exception("Error converting GetString field to double:" & name, ex)
            End Try
        End Function

        Public Overloads Function GetInteger(name As String) As Integer Implements INullMappingDataReader.GetInteger
            Dim value As Object = GetFieldValue(name)

            Try
                'Must handle null values here or get an error. Change to zero
                If value Is Nothing Then
                    LastFieldNotNull = False
                    Return 0
                Else
                    LastFieldNotNull = True
                    ' CInt rounds halves to the nearest even number, so 2.5 gives 2 and 3.5 gives
                    ' 4. A value outside the Int32 range raises OverflowException, which is then
                    ' wrapped.
                    Return CInt(value)
                End If
            Catch ex As Exception
                Throw New Exception("Error converting GetString field to string:" & name, ex)
            End Try
        End Function

        Public Overloads Function GetBoolean(name As String) As Boolean Implements INullMappingDataReader.GetBoolean
            Dim value As Object = GetFieldValue(name)

            Try
                'Must handle null values here or get an error. Change to False
                If value Is Nothing Then
                    LastFieldNotNull = False
                    Return False
                Else
                    LastFieldNotNull = True
                    ' CBool turns any non-zero number into True and 0 into False. The strings
                    ' "True" and "False" are also accepted.
                    Return CBool(value)
                End If
            Catch ex As Exception
                Throw New Exception("Error converting GetString field to string:" & name, ex)
            End Try
        End Function

        Public Overloads Function GetBytes(name As String) As Byte() Implements INullMappingDataReader.GetBytes
            ' This reader checks DBNull itself with the reader's IsDBNull, not by testing for
            ' Nothing, so it does not go through GetFieldValue or its DataMappingException
            ' wrapping.
            Dim i As Integer = GetOrdinal(name)
            Dim bytDate As Byte()

            If IsDBNull(i) Then
                LastFieldNotNull = False
                bytDate = {}
            Else
                LastFieldNotNull = True
                ' Makes a nine-element array and copies up to eight bytes from the start of the
                ' column into it, beginning at index 0.
                ReDim bytDate(0 To 8)
                MyBase.GetBytes(i, 0, bytDate, 0, 8)
            End If

            Return bytDate
        End Function

        Public Overrides ReadOnly Property Item(name As String) As Object Implements INullMappingDataReader.Item
            Get
                Dim i As Integer = GetOrdinal(name)
                ' Only String, DateTime, Double and Integer columns get a substitute value. A
                ' DBNull in a column of any other type falls through to the base Item, and
                ' LastFieldNotNull is still False.
                If IsDBNull(i) Then
                    LastFieldNotNull = False
                    If GetFieldType(i) Is GetType(String) Then
                        Return String.Empty
                    ElseIf GetFieldType(i) Is GetType(DateTime) Then
                        Return _nullDate
                    ElseIf GetFieldType(i) Is GetType(Double) Then
                        ' The literal is a boxed Double and the next one a boxed Integer, so
                        ' callers that unbox to the column's type do not get a cast error.
                        Return 0.0
                    ElseIf GetFieldType(i) Is GetType(Integer) Then
                        Return 0
                    End If
                End If

                ' Set again here because the substitution branch returns before reaching it. For a
                ' non-null column this is the only place the flag becomes True.
                LastFieldNotNull = Not IsDBNull(i)
                Return MyBase.Item(i)
            End Get
        End Property

#End Region

    End Class
End Namespace
