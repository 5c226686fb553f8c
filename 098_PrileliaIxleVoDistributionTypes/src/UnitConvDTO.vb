' Describes a conversion between two units as a factor plus a method code, and applies it to
' quantities with rounding. Factor turns the method and stored factor into a multiplier from
' FromUnit to ToUnit, and InvertedFactor gives the multiplier for the way back. ConvertQty and
' ConvertBackQty multiply by one of these and round through Utils.NewRound to the decimal places
' of the target side. ConversionMethod must be set before converting, because the constructor
' leaves it empty and an empty method raises an error.
Imports Prilelia.API.Types

Public Class UnitConvDTO

    Private _fromUnit As String
    Private _toUnit As String
    Private _conversionFactor As Double
    Private _conversionMethod As String
    Private _toDecimalPlaces As Integer
    Private _fromDecimalPlaces As Integer


    Public Sub New()
        _fromUnit = ""
        _toUnit = ""
        _conversionMethod = ""
    End Sub

    Public Property FromDecimalPlaces As Integer
        Get
            Return _fromDecimalPlaces
        End Get
        Set(value As Integer)
            _fromDecimalPlaces = value
        End Set
    End Property

    Public Property ToDecimalPlaces As Integer
        Get
            Return _toDecimalPlaces
        End Get
        Set(value As Integer)
            _toDecimalPlaces = value
        End Set
    End Property

    Public Property ConversionMethod As String
        Get
            Return _conversionMethod
        End Get
        Set(ByVal value As String)
            _conversionMethod = value
        End Set
    End Property

    Public Property ConversionFactor As Double
        Get
            Return _conversionFactor
        End Get
        Set(ByVal value As Double)
            _conversionFactor = value
        End Set
    End Property

    Public Property ToUnit() As String
        Get
            Return _toUnit
        End Get
        Set(ByVal value As String)
            ' Trailing spaces are dropped, so "BOX  " is stored as "BOX". A Nothing value would
            ' fail at TrimEnd, so callers must pass a string; the same holds for FromUnit.
            _toUnit = value.TrimEnd
        End Set
    End Property

    Public Property FromUnit() As String
        Get
            Return _fromUnit
        End Get
        Set(ByVal value As String)
            _fromUnit = value.TrimEnd
        End Set
    End Property

    Public Function Factor() As Double
        'Summary: Get the conversion factor; handling various conversion methods

        Factor = 0.0

        ' "*" uses the factor as it is, and "/" uses its reciprocal: with method "/" and factor
        ' 12, Factor is about 0.0833, so 24 becomes 2. With "/" and a factor of 0, Double division
        ' gives infinity rather than raising an error.
        If _conversionMethod = "*" Then
            Factor = 1.0 * _conversionFactor
        ElseIf _conversionMethod = "/" Then
            Factor = 1.0 / _conversionFactor
        ElseIf _conversionMethod = "R" Then
            Factor = _conversionFactor / 1.0
        Else
            ' Any other code, including the empty default, raises through Err.Raise, which reaches
            ' the caller as an exception.
            Err.Raise(vbObjectError, "clsConvertUnit.Factor", "Invalid conversion method " & _conversionMethod)
        End If

    End Function

    Public Function InvertedFactor() As Double
        'Summary: Get the coversion factor from the toUnit to the fromUnit

        InvertedFactor = 0.0

        If _conversionMethod = "*" Then
            InvertedFactor = 1.0 / _conversionFactor
        ElseIf _conversionMethod = "/" Then
            InvertedFactor = 1.0 * _conversionFactor
        ElseIf _conversionMethod = "R" Then
            InvertedFactor = _conversionFactor * 1.0
        Else
            Err.Raise(vbObjectError, "clsConvertUnit.InvertedFactor", "Invalid conversion method " & _conversionMethod)
        End If

    End Function

    ''' <summary>
    ''' Writes the fields directly, bypassing the TrimEnd in the unit setters; the source's units
    ''' already went through those setters.
    ''' </summary>
    Public Sub CopyFrom(ByRef oSource As UnitConvDTO)

        With oSource
            _fromUnit = .FromUnit
            _toUnit = .ToUnit
            _conversionFactor = .ConversionFactor
            _conversionMethod = .ConversionMethod
            _toDecimalPlaces = .ToDecimalPlaces
            _fromDecimalPlaces = .FromDecimalPlaces
        End With

    End Sub

    ''' <summary>
    ''' Example with method "*" and factor 12: ConvertQty(3) gives 36, rounded to ToDecimalPlaces.
    ''' dQty is only read and is never changed.
    ''' </summary>
    Public Function ConvertQty(ByRef dQty As Double) As Double
        'Summary:   Convert the quatity dQty from fromUnit to toUnit

        Return Utils.NewRound(dQty * Factor, _toDecimalPlaces)

    End Function

    ''' <summary>
    ''' Reverses ConvertQty with the same settings: ConvertBackQty(36) gives 36 × (1/12) = 3,
    ''' rounded to FromDecimalPlaces.
    ''' </summary>
    Public Function ConvertBackQty(ByRef dQty As Double) As Double
        'Summary:   Convert the quatity dQty from toUnit to fromUnit

        Return Utils.NewRound(dQty * InvertedFactor, _fromDecimalPlaces)

    End Function

End Class
