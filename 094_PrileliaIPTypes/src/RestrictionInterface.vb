' One restriction: an id, a description, the owning service name, four access flags and a list of
' per-field details. The flags are independent booleans; nothing here keeps them mutually
' exclusive, so several can be True at once. Details starts as an empty list, but unlike the lists
' created on demand elsewhere, it becomes Nothing if the setter is given Nothing.
Imports System.Collections.Generic

<Serializable()> _
Public Class RestrictionInterface

#Region "Declarations "
    'Private 
    Private _id As Integer
    Private _description As String
    Private _noAccess As Boolean
    Private _readOnly As Boolean
    Private _fullAccess As Boolean
    Private _fieldLevelAccess As Boolean
    Private _serviceName As String
    Private _details As Generic.List(Of RestrictionDetailInterface) = New List(Of RestrictionDetailInterface)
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

    Public Property NoAccess() As Boolean
        Get
            Return _noAccess
        End Get
        Set(ByVal Value As Boolean)
            _noAccess = Value
        End Set
    End Property

    ''' <summary>
    ''' The name is bracketed because ReadOnly is a Visual Basic keyword. Callers reach it after a
    ''' dot without brackets.
    ''' </summary>
    Public Property [Readonly]() As Boolean
        Get
            Return _readOnly
        End Get
        Set(ByVal Value As Boolean)
            _readOnly = Value
        End Set
    End Property

    Public Property FullAccess() As Boolean
        Get
            Return _fullAccess
        End Get
        Set(ByVal Value As Boolean)
            _fullAccess = Value
        End Set
    End Property

    Public Property FieldLevelAccess() As Boolean
        Get
            Return _fieldLevelAccess
        End Get
        Set(ByVal Value As Boolean)
            _fieldLevelAccess = Value
        End Set
    End Property

    Public Property ServiceName() As String
        Get
            Return _serviceName
        End Get
        Set(ByVal Value As String)
            _serviceName = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns whatever list was last assigned, including Nothing.
    ''' </summary>
    Public Property Details() As List(Of RestrictionDetailInterface)
        Get
            Return _details
        End Get
        Set(value As List(Of RestrictionDetailInterface))
            _details = value
        End Set
    End Property

#End Region

End Class
