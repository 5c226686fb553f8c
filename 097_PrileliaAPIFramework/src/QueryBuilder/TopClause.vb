Option Explicit On
Option Strict On
Option Infer On

Namespace QueryBuilder

''' <summary>
''' Value-type pair of a count and its unit; declared without New, Quantity is 0.
''' </summary>
Public Structure TopClause
    Public Quantity As Integer
    Public Unit As Enums.TopUnit

    ''' <summary>
    ''' The unit defaults to Records.
    ''' </summary>
    Public Sub New(ByVal nr As Integer)
        Quantity = nr
        Unit = Enums.TopUnit.Records
    End Sub

    ''' <summary>
    ''' Quantity is stored unchecked, so zero or negative counts pass through as given.
    ''' </summary>
    Public Sub New(ByVal nr As Integer, ByVal aUnit As Enums.TopUnit)
        Quantity = nr
        Unit = aUnit
    End Sub
End Structure

End Namespace
