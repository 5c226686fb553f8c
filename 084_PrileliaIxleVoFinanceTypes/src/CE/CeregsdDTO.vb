' Plain holder for a register code, its description, a register type and a NormalRegister value.
' It has no behaviour of its own.
Namespace CE


    ''' <summary>
    ''' Equality is by reference, and all four strings are Nothing until set.
    ''' </summary>
    Public Class CeregsdDTO
        Private _Register As String

        Public Property Register() As String
            Get
                Return _Register
            End Get
            Set(ByVal Value As String)
                _Register = Value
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

        Private _RegisterType As String

        Public Property RegisterType() As String
            Get
                Return _RegisterType
            End Get
            Set(ByVal Value As String)
                _RegisterType = Value
            End Set
        End Property

        Private _NormalRegister As String

        Public Property NormalRegister() As String
            Get
                Return _NormalRegister
            End Get
            Set(ByVal Value As String)
                _NormalRegister = Value
            End Set
        End Property

    End Class
End Namespace
