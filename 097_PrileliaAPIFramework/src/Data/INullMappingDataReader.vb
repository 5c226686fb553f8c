' Adds to IDataReader a set of getters that look up a column by name and return a typed value.
Option Strict On
Namespace Data

    Public Interface INullMappingDataReader : Inherits IDataReader

        Function GetString(ByVal name As String) As String
        Function GetDate(ByVal name As String) As DateTime
        ''' <summary>
        ''' Unlike GetDate, this returns Nullable(Of DateTime), so a result can carry no date at
        ''' all.
        ''' </summary>
        Function GetNullableOfDate(ByVal name As String) As Nullable(Of DateTime)
        Function GetDouble(ByVal name As String) As Double
        Function GetInteger(ByVal name As String) As Integer
        Function GetBoolean(ByVal name As String) As Boolean
        Function GetBytes(ByVal name As String) As Byte()

        Default ReadOnly Property Item(ByVal name As String) As Object

    End Interface
End Namespace
