''' <summary>
''' Carries a date both as a Date and as separate date and time strings. The three values are stored
''' independently, so setting FullDate does not refresh SDate or STime, and callers must keep them
''' consistent. An unset FullDate reads as Date.MinValue.
''' </summary>
Public Class SESDateDTO

#Region "Private Declarations"
    Private _sTime As String
    Private _fullDate As Date
    Private _sDate As String
#End Region

#Region "Public declarations"
    Public Property STime() As String
        Get
            Return _sTime
        End Get
        Set(ByVal value As String)
            _sTime = value
        End Set
    End Property

    Public Property FullDate() As Date
        Get
            Return _fullDate
        End Get
        Set(ByVal value As Date)
            _fullDate = value
        End Set
    End Property

    Public Property SDate() As String
        Get
            Return _sDate
        End Get
        Set(ByVal value As String)
            _sDate = value
        End Set
    End Property

#End Region

End Class
