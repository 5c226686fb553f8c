''' <summary>
''' One exclusion record tied to a detail through DetailID, with string range bounds, notes, and an
''' error flag and message. It holds values only.
''' </summary>
<Serializable()> _
Public Class RVSExclusionsInterface

#Region " Declarations "
    'Private 
    Private _ID As Integer
    Private _DetailID As Integer
    Private _RangeStart As String
    Private _RangeEnd As String
    Private _Notes As String

    Private _HasError As Boolean
    Private _ErrorMessage As String

    'Public

#End Region

#Region " Properties "

    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal Value As Integer)
            _ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the owning detail's ID. Nothing here checks that such a detail exists, or that this
    ''' object sits in that detail's Exclusions list.
    ''' </summary>
    Public Property DetailID() As Integer
        Get
            Return _DetailID
        End Get
        Set(ByVal Value As Integer)
            _DetailID = Value
        End Set
    End Property

    ''' <summary>
    ''' The bounds are strings with no ordering or presence check, the same as the include ranges.
    ''' </summary>
    Public Property RangeStart() As String
        Get
            Return _RangeStart
        End Get
        Set(ByVal Value As String)
            _RangeStart = Value
        End Set
    End Property

    Public Property RangeEnd() As String
        Get
            Return _RangeEnd
        End Get
        Set(ByVal Value As String)
            _RangeEnd = Value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return _Notes
        End Get
        Set(ByVal Value As String)
            _Notes = Value
        End Set
    End Property

    Public Property HasError() As Boolean
        Get
            Return _HasError
        End Get
        Set(ByVal Value As Boolean)
            _HasError = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal Value As String)
            _ErrorMessage = Value
        End Set
    End Property

#End Region

End Class
