''' <summary>
''' A plain name/value pair of strings, each held in a private backing field and exposed through a
''' read-write property that stores whatever it is given.
''' </summary>
Public Class SettingDto

    Private _Name As String

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Private _Value As String

    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal Value As String)
            _Value = Value
        End Set
    End Property
End Class
