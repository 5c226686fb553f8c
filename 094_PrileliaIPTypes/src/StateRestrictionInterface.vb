''' <summary>
''' Pairs an id and description with one RestrictionInterface and the RestrictionsApplies that lists
''' who it covers.
''' </summary>
<Serializable()> _
Public Class StateRestrictionInterface
#Region "Declarations "
    Private _id As Integer
    Private _description As String
    Private _restriction As RestrictionInterface
    Private _appliesTo As RestrictionsApplies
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

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    ''' <summary>
    ''' Both Restriction and AppliesTo start as Nothing and are never created on demand. Callers
    ''' must assign or check them before reading their members.
    ''' </summary>
    Public Property Restriction() As RestrictionInterface
        Get
            Return _restriction
        End Get
        Set(ByVal Value As RestrictionInterface)
            _restriction = Value
        End Set
    End Property

    Public Property AppliesTo() As RestrictionsApplies
        Get
            Return _appliesTo
        End Get
        Set(ByVal Value As RestrictionsApplies)
            _appliesTo = Value
        End Set
    End Property
#End Region

End Class
