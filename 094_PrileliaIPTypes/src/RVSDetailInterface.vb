''' <summary>
''' One include range for a data set: string start and end values, an access level, notes, and a
''' list of RVSExclusionsInterface records. It also holds an error flag and message that this class
''' itself never sets. Apart from the lazily created exclusions list, it holds values only.
''' </summary>
<Serializable()> _
Public Class RVSDetailInterface

#Region " Declarations "
    'Private 
    Private _ID As Integer
    Private _DataSetID As Integer
    Private _RangeStart As String
    Private _RangeEnd As String
    Private _RVSAccessLevel As RVSAccessLevel
    Private _Notes As String

    Private _Exclusions As List(Of RVSExclusionsInterface)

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

    Public Property DataSetID() As Integer
        Get
            Return _DataSetID
        End Get
        Set(ByVal Value As Integer)
            _DataSetID = Value
        End Set
    End Property

    ''' <summary>
    ''' The range bounds are plain strings, so how they order depends on the comparison the caller
    ''' applies. Nothing here checks that the start comes before the end, or that either bound is
    ''' set.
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

    Public Property RVSAccessLevel() As RVSAccessLevel
        Get
            Return _RVSAccessLevel
        End Get
        Set(ByVal Value As RVSAccessLevel)
            _RVSAccessLevel = Value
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

    ''' <summary>
    ''' Serialised as ExclusionsRanges elements. A Nothing list is replaced with a new empty one on
    ''' read, so callers can add exclusions without a null check.
    ''' </summary>
    <Xml.Serialization.XmlArrayItem(ElementName:="ExclusionsRanges")> _
    Public Property Exclusions() As List(Of RVSExclusionsInterface)
        Get
            If _Exclusions Is Nothing Then
                _Exclusions = New List(Of RVSExclusionsInterface)
            End If

            Return _Exclusions
        End Get
        Set(ByVal Value As List(Of RVSExclusionsInterface))
            _Exclusions = Value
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
