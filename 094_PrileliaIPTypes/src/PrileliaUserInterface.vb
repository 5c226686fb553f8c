' Carries a user's identity, contact, role and database credentials as a WCF data contract, along
' with a permissions object and an error flag and message. Only members marked DataMember are
' serialised, so UpdatePassword, Permission, HasError and ErrorMessage stay on the side that set
' them. Every string setter trims its input, so assigning Nothing throws NullReferenceException
' instead of storing it. CopyTo pushes the identity and credential fields and the permission flags
' into another instance, leaving that instance's error state and UpdatePassword flag untouched.
Imports System.Runtime.Serialization

<DataContract(Namespace:="http://www.prilelia.co.uk")> _
Public Class PrileliaUserInterface

#Region "Public properties"

    'Private            
    Private m_sUserID As String = String.Empty
    Private m_sSageUser As String = String.Empty
    Private m_sEmailAddress As String = String.Empty
    Private m_sDepartment As String = String.Empty
    Private m_sRoleID As String = String.Empty
    Private m_sFullName As String = String.Empty
    Private m_sPassword As String = String.Empty
    Private m_sDBUser As String = String.Empty
    Private m_sDBPassword As String = String.Empty
    ''' <summary>
    ''' Created with the instance, so Permission is not Nothing on a newly constructed object.
    ''' DataContractSerializer does not run constructors or field initialisers, so a deserialised
    ''' copy starts with this field as Nothing; CopyTo checks for that on the source side.
    ''' </summary>
    Private m_oPermissions As New PrileliaUserPermissionsInterface

    Private m_bHasError As Boolean = False
    Private m_sErrorMessage As String = String.Empty
    Private m_bUpdatePassword As Boolean = False

    'Public 
    <DataMember> _
    Public Property UserID() As System.String
        Get
            Return m_sUserID
        End Get
        Set(ByVal value As System.String)
            ' Trim rejects Nothing, so UserID cannot be set to Nothing; a value of "  abc " is
            ' stored as "abc".
            m_sUserID = value.Trim()
        End Set
    End Property

    <DataMember> _
    Public Property FullName() As System.String
        Get
            Return m_sFullName
        End Get
        Set(ByVal value As System.String)
            m_sFullName = value.Trim
        End Set
    End Property

    <DataMember> _
    Public Property RoleID() As System.String
        Get
            Return m_sRoleID
        End Get
        Set(ByVal value As System.String)
            m_sRoleID = value.Trim
        End Set
    End Property

    <DataMember> _
    Public Property SageUser() As System.String
        Get
            Return m_sSageUser
        End Get
        Set(ByVal value As System.String)
            m_sSageUser = value.Trim()
        End Set
    End Property


    <DataMember> _
    Public Property EmailAddress() As System.String
        Get
            Return m_sEmailAddress
        End Get
        Set(ByVal value As System.String)
            m_sEmailAddress = value.Trim()
        End Set
    End Property

    <DataMember> _
    Public Property Department() As System.String
        Get
            Return m_sDepartment
        End Get
        Set(ByVal value As System.String)
            m_sDepartment = value.Trim()
        End Set
    End Property

    <DataMember> _
    Public Property Password() As String
        Get
            Return m_sPassword
        End Get
        Set(ByVal value As String)
            m_sPassword = value.Trim()
        End Set
    End Property

    <DataMember> _
    Public Property DBPassword() As String
        Get
            Return m_sDBPassword
        End Get
        Set(ByVal value As String)
            m_sDBPassword = value.Trim()
        End Set
    End Property

    <DataMember> _
    Public Property DBUser() As String
        Get
            Return m_sDBUser
        End Get
        Set(ByVal value As String)
            m_sDBUser = value.Trim()
        End Set
    End Property

    Public Property UpdatePassword() As Boolean
        Get
            Return m_bUpdatePassword
        End Get
        Set(ByVal value As Boolean)
            m_bUpdatePassword = value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts Nothing, which CopyTo tolerates on the source side by skipping the
    ''' permission copy.
    ''' </summary>
    Public Property Permission() As PrileliaUserPermissionsInterface
        Get
            Return m_oPermissions
        End Get
        Set(ByVal value As PrileliaUserPermissionsInterface)
            m_oPermissions = value
        End Set
    End Property


#Region "Error Handling     "
    Public Property HasError() As Boolean
        Get
            Return m_bHasError
        End Get
        Set(ByVal value As Boolean)
            m_bHasError = value
        End Set
    End Property

    Public Property ErrorMessage() As System.String
        Get
            Return m_sErrorMessage
        End Get
        Set(ByVal value As System.String)
            ' Trimmed like the other string setters, so an error message of Nothing cannot be
            ' assigned.
            m_sErrorMessage = value.Trim().ToString()
        End Set
    End Property
#End Region

#End Region

    ''' <summary>
    ''' Used to copy individual fields 
    ''' </summary>
    ''' <param name="target">Target object to be set with current fields</param>
    Public Sub CopyTo(ByVal target As PrileliaUserInterface)
        ' target must not be Nothing. Every value goes through the target's setters, which trim
        ' again; this leaves values that are already trimmed unchanged.
        target.DBPassword = Me.DBPassword
        target.DBUser = Me.DBUser
        target.Department = Me.Department
        target.EmailAddress = Me.EmailAddress
        target.FullName = Me.FullName
        target.Password = Me.Password
        With target
            ' Copies the flags into the target's existing permissions object instead of sharing
            ' this one, so later changes to either object do not affect the other. This throws if
            ' target.Permission is Nothing.
            If Me.Permission IsNot Nothing Then Me.Permission.CopyTo(.Permission)
            .RoleID = Me.RoleID
            .SageUser = Me.SageUser
            .UserID = Me.UserID

        End With

    End Sub
End Class
''' <summary>
''' Two auto-implemented flags, both False on a new instance. The class is marked Serializable but
''' is not a data contract, and it is not a DataMember of PrileliaUserInterface.
''' </summary>
<Serializable()> _
Public Class PrileliaUserPermissionsInterface

#Region "Public properties"
    'Private            

    'Public 
    Public Property IsIPAdmin() As Boolean
    Public Property IsPowerUser() As Boolean

#End Region

    ''' <summary>
    ''' Used to copy individual fields
    ''' </summary>
    ''' <param name="target">Target object to be set with current fields</param>
    Public Sub CopyTo(ByVal target As PrileliaUserPermissionsInterface)
        ' target must not be Nothing. Each flag is copied by value.
        target.IsIPAdmin = IsIPAdmin
        target.IsPowerUser = IsPowerUser

    End Sub
End Class
