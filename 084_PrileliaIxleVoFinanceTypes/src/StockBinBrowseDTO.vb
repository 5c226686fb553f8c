''' <summary>
''' Holds one row of bin-browse data as five text properties over private fields, with no checks,
''' conversions or serialization attributes. Priority is text too, so any ordering by it is textual:
''' in an ordinal comparison "10" sorts before "9". Every field starts as Nothing until assigned.
''' </summary>
Public Class StockBinBrowseDTO

#Region "Private members"

    Dim _BinNumber As String
    Dim _AlphaCode As String
    Dim _Priority As String
    Dim _Status As String
    Dim _Description As String

#End Region

#Region "Public Properties"

    Public Property BinNumber As String
        Get
            Return _BinNumber
        End Get
        Set(value As String)
            _BinNumber = value
        End Set
    End Property

    Public Property AlphaCode As String
        Get
            Return _AlphaCode
        End Get
        Set(value As String)
            _AlphaCode = value
        End Set
    End Property

    Public Property Priority As String
        Get
            Return _Priority
        End Get
        Set(value As String)
            _Priority = value
        End Set
    End Property

    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            _Status = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
        End Set
    End Property

#End Region

End Class
