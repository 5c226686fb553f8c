' Describes a currency conversion and applies it in both directions. Convert and ConvertTo are
' mirror images: Convert divides when ConversionOperator is "/", ConvertTo divides when it is "*",
' and each multiplies otherwise. Convert rounds to BaseDp and ConvertTo rounds to DecimalPlaces,
' while the WithoutRounding variants skip Utils.NewRound. A rate of exactly 1 returns the input
' unrounded in every direction.
Imports Prilelia.API.Types
Imports Prilelia.DTO.Base

Public Class CurrencyConvDTO
    Inherits BusinessDTO


    Public Property [Base]() As String
    Public Property Currency() As String
    Public Property Year() As String
    Public Property CurrencyType() As String
    Public Property Frequency() As String
    Public Property Period() As String
    Public Property SpotDate() As Date?
    Public Property IsReversed() As Boolean


    ''' <summary>
    ''' Equality depends only on ExchangeRate, DecimalPlaces, ConversionOperator and BaseDp, so two
    ''' conversions for different currencies or periods compare equal when those four match.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As CurrencyConvDTO = DirectCast(obj, CurrencyConvDTO)

        Return Not (Me.ExchangeRate <> other.ExchangeRate OrElse _
               Me.DecimalPlaces <> other.DecimalPlaces OrElse _
               Me.ConversionOperator <> other.ConversionOperator OrElse _
               Me.BaseDp <> other.BaseDp)

    End Function

    Public Property ExchangeRate() As Double
    Public Property ConversionOperator() As String
    Public Property DecimalPlaces() As Integer
    Public Property BaseDp() As Integer

    ''' <summary>
    ''' A Nothing input raises ApplicationException instead of converting; otherwise it defers to
    ''' the Double overload.
    ''' </summary>
    Public Function Convert(ByVal value As Double?) As Double
        If Not value.HasValue Then
            Throw New ApplicationException("Null value passed to currency conversion Convert")
        End If
        Return Convert(value.Value)
    End Function
    ''' <summary>
    ''' Any operator other than "/", including Nothing, multiplies. Example: with rate 2 and
    ''' operator "*", 10 becomes 20, rounded to BaseDp places.
    ''' </summary>
    Public Function Convert(ByVal value As Double) As Double
        If Me.ExchangeRate = 1 Then Return value
        If Me.ConversionOperator = "/" Then
            Return Utils.NewRound(value / Me.ExchangeRate, Me.BaseDp)
        End If

        Return Utils.NewRound(value * Me.ExchangeRate, Me.BaseDp)
    End Function
    Public Function ConvertWithoutRounding(ByVal value As Double) As Double
        If Me.ExchangeRate = 1 Then Return value
        If Me.ConversionOperator = "/" Then
            Return value / Me.ExchangeRate
        End If
        Return value * Me.ExchangeRate
    End Function

    Public Function ConvertTo(ByVal value As Double?) As Double
        If Not value.HasValue Then
            Throw New ApplicationException("Null value passed to currency conversion ConvertTo")
        End If
        Return ConvertTo(value.Value)
    End Function

    ''' <summary>
    ''' Reverses Convert. With rate 2 and operator "*", 20 becomes 10, rounded to DecimalPlaces
    ''' places rather than BaseDp.
    ''' </summary>
    Public Function ConvertTo(ByVal value As Double) As Double
        If Me.ExchangeRate = 1 Then Return value
        If Me.ConversionOperator = "*" Then
            Return Utils.NewRound(value / Me.ExchangeRate, Me.DecimalPlaces)
        End If

        Return Utils.NewRound(value * Me.ExchangeRate, Me.DecimalPlaces)
    End Function
    Public Function ConvertToWithoutRounding(ByVal value As Double) As Double
        If Me.ExchangeRate = 1 Then Return value
        If Me.ConversionOperator = "*" Then
            Return value / Me.ExchangeRate
        End If
        Return value * Me.ExchangeRate
    End Function

    ''' <summary>
    ''' Copies each of the twelve properties declared in this class from source.
    ''' </summary>
    Public Sub CopyFrom(ByVal source As CurrencyConvDTO)
        With source
            Me.Base = .Base
            Me.Currency = .Currency
            Me.Year = .Year
            Me.CurrencyType = .CurrencyType
            Me.Period = .Period
            Me.SpotDate = .SpotDate
            Me.Frequency = .Frequency
            Me.IsReversed = .IsReversed
            Me.ConversionOperator = .ConversionOperator
            Me.DecimalPlaces = .DecimalPlaces
            Me.BaseDp = .BaseDp
            Me.ExchangeRate = .ExchangeRate
        End With
    End Sub

End Class
