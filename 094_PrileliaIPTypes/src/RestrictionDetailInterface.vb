''' <summary>
''' Read and write flags for one named range, with an id and a description. It holds values only.
''' </summary>
<Serializable()> _
Public Class RestrictionDetailInterface

#Region " Declarations "
    'Private 
    Private _id As Integer
    Private _field As String
    Private _description As String
    Private _canRead As Boolean
    Private _canWrite As Boolean
#End Region

#Region " Properties "
    Public Property Id() As Integer
        Get
            Return _id
        End Get
        Set(ByVal Value As Integer)
            _id = Value
        End Set
    End Property

    ''' <summary>
    ''' RangeName reads and writes the _field backing field. XmlSerializer writes the property name
    ''' RangeName, while binary serialisation of this Serializable class records the field name
    ''' _field.
    ''' </summary>
    Public Property RangeName() As String
        Get
            Return _field
        End Get
        Set(ByVal Value As String)
            _field = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    Public Property ReadPermission() As Boolean
        Get
            Return _canRead
        End Get
        Set(ByVal Value As Boolean)
            _canRead = Value
        End Set
    End Property

    Public Property WritePermission() As Boolean
        Get
            Return _canWrite
        End Get
        Set(ByVal Value As Boolean)
            _canWrite = Value
        End Set
    End Property
#End Region
End Class
