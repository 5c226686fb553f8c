''' <summary>
''' Pairs a short code and description with a list of detail lines. The list starts empty, so
''' Details can be read and appended to straight after construction.
''' </summary>
Public Class ShortCodeDTo

    Private _ShortCodeDetail As New List(Of ShortCodeDetailsDTo)
    Private _ShortCode As String
    Private _Description As String

    Public Property Details() As List(Of ShortCodeDetailsDTo)
        Get
            Return _ShortCodeDetail
        End Get
        Set(ByVal value As List(Of ShortCodeDetailsDTo))
            ' The setter keeps the caller's list reference, so later changes to that list show
            ' here. Assigning Nothing makes Details return Nothing.
            _ShortCodeDetail = value
        End Set
    End Property

    Public Property ShortCode() As String
        Get
            Return _ShortCode
        End Get
        Set(ByVal value As String)
            _ShortCode = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

End Class
