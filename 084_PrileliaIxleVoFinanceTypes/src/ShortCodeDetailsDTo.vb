''' <summary>
''' One detail line of a short code: a nominal code with a percentage and an appointed value, both
''' Double and defaulting to 0. Nothing here derives one amount from the other, so each must be set
''' explicitly.
''' </summary>
Public Class ShortCodeDetailsDTo
    Private _NominalCode As String
    Private _Percentage As Double
    Private _AppointedValue As Double


    Public Property NominalCode() As String
        Get
            Return _NominalCode
        End Get
        Set(ByVal value As String)
            _NominalCode = value
        End Set
    End Property


    Public Property Percentage() As Double
        Get
            Return _Percentage
        End Get
        Set(ByVal value As Double)
            _Percentage = value
        End Set
    End Property


    Public Property AppointedValue() As Double
        Get
            Return _AppointedValue
        End Get
        Set(ByVal value As Double)
            _AppointedValue = value
        End Set
    End Property

End Class
