''' <summary>
''' Holds one configuration record: an ID, server path, master server and database, default database
''' credentials, a version string and an integer licence method. Every string setter trims its
''' value, and passing Nothing throws NullReferenceException from Trim. This includes
''' DefaultDBPassword, so spaces at its edges are removed. LicenceMethod is stored unchecked and
''' starts at 0 until a caller sets it. HasError and ErrorMessage are kept separately, so a caller
''' reporting a failure must set the flag and the message itself. Reading an error therefore means
''' checking HasError rather than whether ErrorMessage is empty.
''' </summary>
Public Class PrileliaConfigInterface

   Private m_sConfigID As String = String.Empty
   Private m_sCSServerPath As String = String.Empty
   Private m_sCSMasterServer As String = String.Empty
   Private m_sCSMasterDB As String = String.Empty
   Private m_sDefaultDBUser As String = String.Empty
   Private m_sDefaultDBPassword As String = String.Empty
   Private m_sSageVersion As String = String.Empty
   Private m_iLicenceMethod As Integer
   Private m_bHasError As Boolean = False
   Private m_sErrorMessage As String = String.Empty

   Public Property ConfigID() As String
      Get
         Return m_sConfigID
      End Get
      Set(value As String)
         m_sConfigID = value.Trim()
      End Set
   End Property
   Public Property CSServerPath() As String
      Get
         Return m_sCSServerPath
      End Get
      Set(value As String)
         m_sCSServerPath = value.Trim()
      End Set
   End Property
   Public Property CSMasterServer() As String
      Get
         Return m_sCSMasterServer
      End Get
      Set(value As String)
         m_sCSMasterServer = value.Trim()
      End Set
   End Property
   Public Property CSMasterDB() As String
      Get
         Return m_sCSMasterDB
      End Get
      Set(value As String)
         m_sCSMasterDB = value.Trim()
      End Set
   End Property
   Public Property DefaultDBUser() As String
      Get
         Return m_sDefaultDBUser
      End Get
      Set(value As String)
         m_sDefaultDBUser = value.Trim()
      End Set
   End Property
   Public Property DefaultDBPassword() As String
      Get
         Return m_sDefaultDBPassword
      End Get
      Set(value As String)
         m_sDefaultDBPassword = value.Trim()
      End Set
   End Property
   Public Property SageVersion() As String
      Get
         Return m_sSageVersion
      End Get
      Set(value As String)
         m_sSageVersion = value.Trim()
      End Set
   End Property
   Public Property LicenceMethod() As Integer
      Get
         Return m_iLicenceMethod
      End Get
      Set(value As Integer)
         m_iLicenceMethod = value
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
