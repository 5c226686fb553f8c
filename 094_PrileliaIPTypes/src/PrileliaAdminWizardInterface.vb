''' <summary>
''' Carries one user's login, role, module and description values between callers, together with an
''' error flag and message. Every string setter trims its value, so leading and trailing spaces are
''' lost; that includes Password, whose stored text can differ from what was typed. Passing Nothing
''' to any string setter throws NullReferenceException from Trim. HasError and ErrorMessage are
''' independent, so setting a message does not raise the flag, and callers must set both to report a
''' failure.
''' </summary>
Public Class PrileliaAdminWizardInterface

   Private m_sUserID As String = String.Empty
   Private m_sPassword As String = String.Empty
   Private m_sFullName As String = String.Empty
   Private m_sRoleID As String = String.Empty
   Private m_sRoleName As String = String.Empty
   Private m_sModuleName As String = String.Empty
   Private m_sDescription As String = String.Empty
   Private m_sHasError As Boolean = False
   Private m_sErrorMessage As String = String.Empty

   Public Property UserID() As String
      Get
         Return m_sUserID
      End Get
      Set(value As String)
         m_sUserID = value.Trim()
      End Set
   End Property

   Public Property Password() As String
      Get
         Return m_sPassword
      End Get
      Set(value As String)
         m_sPassword = value.Trim()
      End Set
   End Property

   Public Property FullName() As String
      Get
         Return m_sFullName
      End Get
      Set(value As String)
         m_sFullName = value.Trim()
      End Set
   End Property

   Public Property RoleID() As String
      Get
         Return m_sRoleID
      End Get
      Set(value As String)
         m_sRoleID = value.Trim()
      End Set
   End Property

   Public Property RoleName() As String
      Get
         Return m_sRoleName
      End Get
      Set(value As String)
         m_sRoleName = value.Trim()
      End Set
   End Property

   Public Property ModuleName() As String
      Get
         Return m_sModuleName
      End Get
      Set(value As String)
         m_sModuleName = value.Trim()
      End Set
   End Property

   Public Property Description() As String
      Get
         Return m_sDescription
      End Get
      Set(value As String)
         m_sDescription = value.Trim()
      End Set
   End Property

   Public Property HasError() As Boolean
      Get
         Return m_sHasError
      End Get
      Set(value As Boolean)
         m_sHasError = value
      End Set
   End Property

   Public Property ErrorMessage() As String
      Get
         Return m_sErrorMessage
      End Get
      Set(value As String)
         m_sErrorMessage = value.Trim()
      End Set
   End Property

End Class
