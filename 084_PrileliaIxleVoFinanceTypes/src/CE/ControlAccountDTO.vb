' Plain holder for one control account setup: the account type, transaction type, currency and
' Sectn, together with the related account codes. It has ten string properties and no logic.
Namespace CE

    ''' <summary>
    ''' Every property is a String with no validation or default, so each reads Nothing until
    ''' assigned. Equality is by reference.
    ''' </summary>
    Public Class ControlAccountDTO
        Private _AccountType As String

        Public Property AccountType() As String
            Get
                Return _AccountType
            End Get
            Set(ByVal Value As String)
                _AccountType = Value
            End Set
        End Property

        Private _AuthSettDisc As String

        Public Property AuthSettDisc() As String
            Get
                Return _AuthSettDisc
            End Get
            Set(ByVal Value As String)
                _AuthSettDisc = Value
            End Set
        End Property

        Private _ControlAccount As String

        Public Property ControlAccount() As String
            Get
                Return _ControlAccount
            End Get
            Set(ByVal Value As String)
                _ControlAccount = Value
            End Set
        End Property

        Private _Currency As String

        Public Property Currency() As String
            Get
                Return _Currency
            End Get
            Set(ByVal Value As String)
                _Currency = Value
            End Set
        End Property

        Private _ExchangeDiff As String

        Public Property ExchangeDiff() As String
            Get
                Return _ExchangeDiff
            End Get
            Set(ByVal Value As String)
                _ExchangeDiff = Value
            End Set
        End Property

        Private _InterestCharge As String

        Public Property InterestCharge() As String
            Get
                Return _InterestCharge
            End Get
            Set(ByVal Value As String)
                _InterestCharge = Value
            End Set
        End Property

        Private _JournalAccount As String

        Public Property JournalAccount() As String
            Get
                Return _JournalAccount
            End Get
            Set(ByVal Value As String)
                _JournalAccount = Value
            End Set
        End Property

        Private _Sectn As String

        Public Property Sectn() As String
            Get
                Return _Sectn
            End Get
            Set(ByVal Value As String)
                _Sectn = Value
            End Set
        End Property

        Private _TransactionType As String

        Public Property TransactionType() As String
            Get
                Return _TransactionType
            End Get
            Set(ByVal Value As String)
                _TransactionType = Value
            End Set
        End Property

        Private _UnauthSettDisc As String

        Public Property UnauthSettDisc() As String
            Get
                Return _UnauthSettDisc
            End Get
            Set(ByVal Value As String)
                _UnauthSettDisc = Value
            End Set
        End Property
    End Class
End Namespace
