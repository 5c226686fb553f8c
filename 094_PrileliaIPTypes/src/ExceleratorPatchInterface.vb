''' <summary>
''' Serialisable record of one patch: an identifier, its release date, its file name and location,
''' and whether it has been applied. It holds values only and runs no logic.
''' </summary>
<Serializable()> _
Public Class ExceleratorPatchInterface

#Region " Declarations "

    'Private 
    Private _ReleaseDate As Date
    ''' <summary>
    ''' File name and path start as empty strings rather than Nothing, so callers can read them
    ''' before anything sets them. The applied flag starts False, and an unset release date reads as
    ''' the default Date value, Date.MinValue.
    ''' </summary>
    Private _FileName As String = String.Empty
    Private _Path As String = String.Empty
    Private _IsPatchApplied As Boolean = False

#End Region

#Region " Properties "

    'Public
    Public Property ID() As Integer
    Public Property ReleaseDate() As Date
        Get
            Return _ReleaseDate
        End Get
        Set(ByVal Value As Date)
            _ReleaseDate = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property

    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal Value As String)
            _Path = Value
        End Set
    End Property
    Public Property IsPatchApplied() As Boolean
        Get
            Return _IsPatchApplied
        End Get
        Set(ByVal Value As Boolean)
            _IsPatchApplied = Value
        End Set
    End Property

#End Region

End Class
