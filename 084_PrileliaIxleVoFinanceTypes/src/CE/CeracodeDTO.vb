' Holds a retention code with a description, five numbered retention type slots and five numbered
' percentages. It has no validation, so slots may be left unset and percentages may be any Double.
Namespace CE

    ''' <summary>
    ''' Equals is not overridden, so comparison is by reference and not by value.
    ''' </summary>
    Public Class CeracodeDTO
        Private _RetentionCode As String

        Public Property RetentionCode() As String
            Get
                Return _RetentionCode
            End Get
            Set(ByVal Value As String)
                _RetentionCode = Value
            End Set
        End Property

        Private _Description As String

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
            End Set
        End Property

        ''' <summary>
        ''' The five type slots are independent strings. Unused slots stay Nothing, and nothing here
        ''' checks them against the percentages.
        ''' </summary>
        Private _RetentionType1 As String

        Public Property RetentionType1() As String
            Get
                Return _RetentionType1
            End Get
            Set(ByVal Value As String)
                _RetentionType1 = Value
            End Set
        End Property

        Private _RetentionType2 As String

        Public Property RetentionType2() As String
            Get
                Return _RetentionType2
            End Get
            Set(ByVal Value As String)
                _RetentionType2 = Value
            End Set
        End Property

        Private _RetentionType3 As String

        Public Property RetentionType3() As String
            Get
                Return _RetentionType3
            End Get
            Set(ByVal Value As String)
                _RetentionType3 = Value
            End Set
        End Property

        Private _RetentionType4 As String

        Public Property RetentionType4() As String
            Get
                Return _RetentionType4
            End Get
            Set(ByVal Value As String)
                _RetentionType4 = Value
            End Set
        End Property

        Private _RetentionType5 As String

        Public Property RetentionType5() As String
            Get
                Return _RetentionType5
            End Get
            Set(ByVal Value As String)
                _RetentionType5 = Value
            End Set
        End Property

        ''' <summary>
        ''' Double fields default to 0, so an unused percentage slot reads as 0. For example, with
        ''' only Percentage1 = 5 set, Percentage2 to Percentage5 all read 0.
        ''' </summary>
        Private _Percentage1 As Double

        Public Property Percentage1() As Double
            Get
                Return _Percentage1
            End Get
            Set(ByVal Value As Double)
                _Percentage1 = Value
            End Set
        End Property

        Private _Percentage2 As Double

        Public Property Percentage2() As Double
            Get
                Return _Percentage2
            End Get
            Set(ByVal Value As Double)
                _Percentage2 = Value
            End Set
        End Property

        Private _Percentage3 As Double

        Public Property Percentage3() As Double
            Get
                Return _Percentage3
            End Get
            Set(ByVal Value As Double)
                _Percentage3 = Value
            End Set
        End Property

        Private _Percentage4 As Double

        Public Property Percentage4() As Double
            Get
                Return _Percentage4
            End Get
            Set(ByVal Value As Double)
                _Percentage4 = Value
            End Set
        End Property

        Private _Percentage5 As Double

        Public Property Percentage5() As Double
            Get
                Return _Percentage5
            End Get
            Set(ByVal Value As Double)
                _Percentage5 = Value
            End Set
        End Property


    End Class
End Namespace
