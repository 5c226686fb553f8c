' Plain holder for a settlement category with four numbered day counts and four numbered
' percentages. It has no logic or validation, and nothing here ties a given day count to a given
' percentage.
Namespace CE

    Public Class CESettDTO
        ''' <summary>
        ''' Long fields default to 0, so an unset day count cannot be told apart from an explicit
        ''' zero.
        ''' </summary>
        Private _days1 As Long

        Public Property Days1() As Long
            Get
                Return _days1
            End Get
            Set(ByVal Value As Long)
                _days1 = Value
            End Set
        End Property

        Private _days2 As Long

        Public Property Days2() As Long
            Get
                Return _days2
            End Get
            Set(ByVal Value As Long)
                _days2 = Value
            End Set
        End Property


        Private _days3 As Long

        Public Property Days3() As Long
            Get
                Return _days3
            End Get
            Set(ByVal Value As Long)
                _days3 = Value
            End Set
        End Property

        Private _days4 As Long

        Public Property Days4() As Long
            Get
                Return _days4
            End Get
            Set(ByVal Value As Long)
                _days4 = Value
            End Set
        End Property

        ''' <summary>
        ''' Percentages default to 0.0 and are stored exactly as given. No range or scale is
        ''' enforced here.
        ''' </summary>
        Private _percent1 As Double

        Public Property Percent1() As Double
            Get
                Return _percent1
            End Get
            Set(ByVal Value As Double)
                _percent1 = Value
            End Set
        End Property

        Private _percent2 As Double

        Public Property Percent2() As Double
            Get
                Return _percent2
            End Get
            Set(ByVal Value As Double)
                _percent2 = Value
            End Set
        End Property

        Private _percent3 As Double

        Public Property Percent3() As Double
            Get
                Return _percent3
            End Get
            Set(ByVal Value As Double)
                _percent3 = Value
            End Set
        End Property

        Private _percent4 As Double

        Public Property Percent4() As Double
            Get
                Return _percent4
            End Get
            Set(ByVal Value As Double)
                _percent4 = Value
            End Set
        End Property

        ''' <summary>
        ''' No Equals override, so two instances with identical values compare unequal by reference.
        ''' </summary>
        Private _settCategory As String

        Public Property SettCategory() As String
            Get
                Return _settCategory
            End Get
            Set(ByVal Value As String)
                _settCategory = Value
            End Set
        End Property
    End Class
End Namespace
