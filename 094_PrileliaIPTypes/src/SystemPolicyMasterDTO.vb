''' <summary>
''' Serializable description of one system policy: key, description, category ID and description,
''' value type, whether it can be configured and whether it exists. CopyFrom assigns all seven
''' properties from the source in turn, and a Nothing source throws NullReferenceException. It is
''' Overridable, but SystemPolicyInterface declares its own Overloads CopyFrom taking a
''' SystemPolicyInterface instead of overriding this one, so which copy runs depends on the declared
''' type of the argument; the derived version calls this one first, then copies the policy value.
''' </summary>
<Serializable()> _
Public Class SystemPolicyMasterDTO

    Private _Key As String
    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal value As String)
            _Key = value
        End Set
    End Property

    Private _Description As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Private _CategoryID As String
    Public Property CategoryID() As String
        Get
            Return _CategoryID
        End Get
        Set(ByVal value As String)
            _CategoryID = value
        End Set
    End Property

    Private _CategoryDescription As String
    Public Property CategoryDescription() As String
        Get
            Return _CategoryDescription
        End Get
        Set(ByVal value As String)
            _CategoryDescription = value
        End Set
    End Property

    Private _ValueType As String
    Public Property ValueType() As String
        Get
            Return _ValueType
        End Get
        Set(ByVal value As String)
            _ValueType = value
        End Set
    End Property
    Private _IsConfigurable As Boolean
    Public Property IsConfigurable() As Boolean
        Get
            Return _IsConfigurable
        End Get
        Set(ByVal value As Boolean)
            _IsConfigurable = value
        End Set
    End Property

    Private _IsExist As Boolean
    Public Property IsExist() As Boolean
        Get
            Return _IsExist
        End Get
        Set(ByVal value As Boolean)
            _IsExist = value
        End Set
    End Property

    Public Overridable Overloads Sub CopyFrom(ByVal source As SystemPolicyMasterDTO)
        With source
            Me.Key = .Key
            Me.Description = .Description
            Me.CategoryID = .CategoryID
            Me.CategoryDescription = .CategoryDescription
            Me.ValueType = .ValueType
            Me.IsConfigurable = .IsConfigurable
            Me.IsExist = .IsExist
        End With
    End Sub
End Class
