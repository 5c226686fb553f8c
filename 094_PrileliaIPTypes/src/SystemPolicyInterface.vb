' Models a system policy as three nested serializable objects: the master description inherited
' from SystemPolicyMasterDTO, a PolicyValue holding the configured value, and a PolicyConfiguredTo
' recording the PolicyTo level and the company, role or user it applies to. Copying runs top-down:
' SystemPolicyInterface.CopyFrom copies the master fields, then PolicyValue.CopyFrom copies its
' own fields and hands on to PolicyConfiguredTo.CopyFrom. Each level copies values into the nested
' objects the target already holds rather than taking the source's references.
Option Strict On

<Serializable()> _
Public Class SystemPolicyInterface
    Inherits SystemPolicyMasterDTO

    ''' <summary>
    ''' Created up front so Value and its ConfiguredTo exist on a new instance; the setter stores
    ''' the given reference, so an assigned object stays shared with the caller.
    ''' </summary>
    Private _PolicyValue As PolicyValue = New PolicyValue
    Public Property Value() As PolicyValue
        Get
            Return _PolicyValue
        End Get
        Set(ByVal value As PolicyValue)
            _PolicyValue = value
        End Set
    End Property

    Sub New()
    End Sub
    ''' <summary>
    ''' Copies only the master fields; Value stays the fresh, empty PolicyValue from the field
    ''' initializer.
    ''' </summary>
    Sub New(ByVal masterDTO As SystemPolicyMasterDTO)
        MyBase.CopyFrom(masterDTO)
    End Sub
    ''' <summary>
    ''' Overloads, not Overrides: a call through a variable typed SystemPolicyMasterDTO binds to the
    ''' base CopyFrom and leaves Value uncopied. Neither source nor source.Value may be Nothing.
    ''' </summary>
    Public Overloads Sub CopyFrom(ByVal source As SystemPolicyInterface)
        MyBase.CopyFrom(source)
        Value.CopyFrom(source.Value)
    End Sub
End Class

''' <summary>
''' For maintaining values that can be configured based on Polocy To
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class PolicyValue
    Private _PVID As Integer
    Public Property PVID() As Integer
        Get
            Return _PVID
        End Get
        Set(ByVal value As Integer)
            _PVID = value
        End Set
    End Property

    Private _Value As String
    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal value As String)
            _Value = value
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

    ''' <summary>
    ''' Separate from the IsExist flags on the master and on ConfiguredTo; each CopyFrom copies only
    ''' its own level's flag.
    ''' </summary>
    Private _IsExist As Boolean
    Public Property IsExist() As Boolean
        Get
            Return _IsExist
        End Get
        Set(ByVal value As Boolean)
            _IsExist = value
        End Set
    End Property

    Private _ConfiguredTo As PolicyConfiguredTo = New PolicyConfiguredTo
    Public Property ConfiguredTo() As PolicyConfiguredTo
        Get
            Return _ConfiguredTo
        End Get
        Set(ByVal value As PolicyConfiguredTo)
            _ConfiguredTo = value
        End Set
    End Property

    Public Sub CopyFrom(ByVal source As PolicyValue)
        With source
            Me.PVID = .PVID
            Me.Value = .Value
            Me.Description = .Description
            Me.IsExist = .IsExist
            Me.ConfiguredTo.CopyFrom(.ConfiguredTo)
        End With
    End Sub


End Class
''' <summary>
''' For maintaining to whom a policy is to be configured
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class PolicyConfiguredTo
    ''' <summary>
    ''' When unset, this is 0, which is PolicyTo.None.
    ''' </summary>
    Private _AppliesTo As PolicyTo
    Public Property AppliesTo() As PolicyTo
        Get
            Return _AppliesTo
        End Get
        Set(ByVal value As PolicyTo)
            _AppliesTo = value
        End Set
    End Property

    Private _Company As String
    Public Property Company() As String
        Get
            Return _Company
        End Get
        Set(ByVal value As String)
            _Company = value
        End Set
    End Property

    Private _RoleID As String
    Public Property RoleID() As String
        Get
            Return _RoleID
        End Get
        Set(ByVal value As String)
            _RoleID = value
        End Set
    End Property

    Private _UserID As String
    Public Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            _UserID = value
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

  
    Public Sub CopyFrom(ByVal source As PolicyConfiguredTo)
        With source
            Me.AppliesTo = .AppliesTo
            Me.Company = .Company
            Me.RoleID = .RoleID
            Me.UserID = .UserID
            Me.IsExist = .IsExist
        End With
    End Sub
End Class
