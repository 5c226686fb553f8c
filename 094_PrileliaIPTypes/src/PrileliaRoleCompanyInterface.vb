''' <summary>
''' Records whether one role may use one company through IsAllowed, which starts False, so a new
''' entry denies access until a caller sets it. RoleID, Company, Description and ErrorMessage trim
''' their values, and giving any of them Nothing throws from Trim. HasError is set independently of
''' ErrorMessage.
''' </summary>
Public Class PrileliaRoleCompanyInterface
   Private m_sRoleID As String = String.Empty
   Private m_sCompany As String = String.Empty
   Private m_bAllowed As Boolean = False
   Private m_bHasError As Boolean = False
   Private m_sErrorMessage As String = String.Empty
   Private m_sDescription As String = String.Empty

   Public Property RoleID() As String
      Get
         Return m_sRoleID
      End Get
      Set(value As String)
         m_sRoleID = value.Trim()
      End Set
   End Property
   Public Property Company() As String
      Get
         Return m_sCompany
      End Get
      Set(value As String)
         m_sCompany = value.Trim()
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
   Public Property IsAllowed() As Boolean
      Get
         Return m_bAllowed
      End Get
      Set(value As Boolean)
         m_bAllowed = value
      End Set
   End Property
   Public Property HasError() As Boolean
      Get
         Return m_bHasError
      End Get
      Set(value As Boolean)
         m_bHasError = value
      End Set
   End Property
   Public Property ErrorMessage() As String
      Get
         Return m_sErrorMessage
      End Get
      Set(value As String)
         m_sErrorMessage = value.Trim().ToString()
      End Set
   End Property
End Class
