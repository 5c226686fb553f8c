''' <summary>
''' Lists the roles, companies and users that a restriction applies to, as string lists that start
''' empty on a new instance.
''' </summary>
<Serializable()> _
Public Class RestrictionsApplies
#Region " Declarations "
    Private _id As Integer
    Private _roles As List(Of String) = New List(Of String)
    Private _companies As List(Of String) = New List(Of String)
    Private _users As List(Of String) = New List(Of String)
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
    ''' The setter accepts Nothing, after which the getter returns Nothing, because the lists are
    ''' not recreated on demand. None of the three lists checks for duplicates or case.
    ''' </summary>
    Public Property Roles() As List(Of String)
        Get
            Return _roles
        End Get
        Set(value As List(Of String))
            _roles = value
        End Set
    End Property

    Public Property Companies() As List(Of String)
        Get
            Return _companies
        End Get
        Set(value As List(Of String))
            _companies = value
        End Set
    End Property

    Public Property Users() As List(Of String)
        Get
            Return _users
        End Get
        Set(value As List(Of String))
            _users = value
        End Set
    End Property
#End Region
End Class
