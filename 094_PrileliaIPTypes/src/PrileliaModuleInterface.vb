''' <summary>
''' Describes one module: its name, description, COM object name, audit setting and permission
''' flags, plus an error flag and message. PermissionByField starts True, and the other Booleans
''' start False. The five-argument constructor trims only the name and description; COMObjectName
''' and Audit are stored as passed, and they are trimmed only when later assigned through their
''' property setters. A Nothing module name or description in the constructor throws from Trim, as
''' does Nothing given to any string setter. ModuleName reads and writes m_sServiceName.
''' AllowDetailAudit and DetailAudit are independent, so nothing stops DetailAudit being True while
''' AllowDetailAudit is False.
''' </summary>
Public Class PrileliaModuleInterface
   Private m_sServiceName As String = String.Empty
   Private m_sDescription As String = String.Empty
   Private m_bPermissionByField As Boolean = True
   Private m_sCOMObjectName As String = String.Empty
   Private m_sAudit As String = String.Empty
   Private m_bAllowDetailAudit As Boolean = False
   Private m_bDetailAudit As Boolean = False
   Private m_bHasError As Boolean = False
   Private m_sErrorMessage As String = String.Empty

   Public Sub New()
      m_sServiceName = String.Empty
      m_sDescription = String.Empty
   End Sub

   Public Sub New(sModuleName As String, sDescription As String, bPermissionByField As Boolean, sCOMObjectName As String, sAudit As String)
      m_sServiceName = sModuleName.Trim()
      m_sDescription = sDescription.Trim()
      m_bPermissionByField = bPermissionByField
      m_sCOMObjectName = sCOMObjectName
      m_sAudit = sAudit
   End Sub

   Public Property ModuleName() As String
      Get
         Return m_sServiceName
      End Get
      Set(value As String)
         m_sServiceName = value.Trim()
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

   Public Property PermissionByField() As Boolean
      Get
         Return m_bPermissionByField
      End Get
      Set(value As Boolean)
         m_bPermissionByField = value
      End Set
   End Property

   Public Property COMObjectName() As String
      Get
         Return m_sCOMObjectName
      End Get
      Set(value As String)
         m_sCOMObjectName = value.Trim()
      End Set
   End Property

   Public Property Audit() As String
      Get
         Return m_sAudit
      End Get
      Set(value As String)
         m_sAudit = value.Trim()
      End Set
   End Property

   Public Property AllowDetailAudit() As Boolean
      Get
         Return m_bAllowDetailAudit
      End Get
      Set(value As Boolean)
         m_bAllowDetailAudit = value
      End Set
   End Property

   Public Property DetailAudit() As Boolean
      Get
         Return m_bDetailAudit
      End Get
      Set(value As Boolean)
         m_bDetailAudit = value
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
