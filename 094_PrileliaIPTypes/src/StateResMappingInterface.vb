''' <summary>
''' Links a state to a restriction within a workflow, with a flag marking the default mapping.
''' StateId is a string, while the restriction and workflow ids are integers.
''' </summary>
<Serializable()> _
Public Class StateResMappingInterface
#Region "Declarations"
    'Private 
    Private _stateId As String
    Private _restrictionId As Integer
    Private _workflowId As Integer
    Private _isDefault As Boolean
#End Region

#Region " Properties "
    Public Property StateId() As String
        Get
            Return _stateId
        End Get
        Set(ByVal Value As String)
            _stateId = Value
        End Set
    End Property

    Public Property [RestrictionId]() As Integer
        Get
            Return _restrictionId
        End Get
        Set(ByVal Value As Integer)
            _restrictionId = Value
        End Set
    End Property

    Public Property [WorkflowId]() As Integer
        Get
            Return _workflowId
        End Get
        Set(ByVal Value As Integer)
            _workflowId = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing here ensures that only one mapping per state or workflow has IsDefault set.
    ''' </summary>
    Public Property [IsDefault]() As Boolean
        Get
            Return _isDefault
        End Get
        Set(ByVal Value As Boolean)
            _isDefault = Value
        End Set
    End Property
#End Region

End Class
