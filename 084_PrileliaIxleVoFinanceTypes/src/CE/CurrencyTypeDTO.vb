' Plain holder for a currency type code and its description, with no logic.
Namespace CE

    Public Class CurrencyTypeDTO

        Private _CurrencyType As String

        Public Property CurrencyType() As String
            Get
                Return _CurrencyType
            End Get
            Set(ByVal Value As String)
                _CurrencyType = Value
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

    End Class
End Namespace
