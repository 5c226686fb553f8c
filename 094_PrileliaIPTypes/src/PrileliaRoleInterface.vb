''' <summary>
''' One role record. AllowToAllComp starts False. RoleID and Role are trimmed on set, so assigning
''' Nothing throws NullReferenceException.
''' </summary>
Public Class PrileliaRoleInterface

   ''' <summary>
   ''' RoleID reads back as an empty string, not Nothing, until it is first assigned.
   ''' </summary>
   Private m_sRoleID As String = String.Empty
   Private m_bHasError As Boolean = False
   Private m_sErrorMessage As String = String.Empty

   Public Property RoleID() As String
      Get
         Return m_sRoleID
      End Get
      Set(value As String)
         ' Trim strips only leading and trailing white space, so "  ADMIN " is stored as "ADMIN"
         ' and an all-blank value becomes an empty string.
         m_sRoleID = value.Trim()
      End Set
   End Property

   Private _role As String = String.Empty
   Public Property Role() As String
      Get
         Return _role
      End Get
      Set(value As String)
         _role = value.Trim()
      End Set
   End Property

   Private _allowToAllComp As Boolean = False
   Public Property AllowToAllComp() As Boolean
      Get
         Return _allowToAllComp
      End Get
      Set(ByVal value As Boolean)
         _allowToAllComp = value
      End Set
   End Property


   ''' <summary>
   ''' HasError is independent of ErrorMessage, so a caller reporting a failure has to set both.
   ''' </summary>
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
         ' Trim already yields a String, so the trailing ToString returns it unchanged, and
         ' assigning Nothing throws here as well.
         m_sErrorMessage = value.Trim().ToString()
      End Set
   End Property
End Class
