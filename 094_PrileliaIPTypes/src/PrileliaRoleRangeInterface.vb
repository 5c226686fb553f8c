''' <summary>
''' Permission for one role on one range of a module in one company. ReadPermission and
''' WritePermission start False and are set independently, so write can be True while read is False.
''' String setters trim, so assigning Nothing throws NullReferenceException.
''' </summary>
Public Class PrileliaRoleRangeInterface

   ''' <summary>
   ''' Each string field starts as String.Empty, so every string property reads back empty rather
   ''' than Nothing until it is assigned.
   ''' </summary>
   Private m_sRoleID As String = String.Empty
   Private m_sCompany As String = String.Empty
   Private m_sServiceName As String = String.Empty
   Private m_sField As String = String.Empty
   ''' <summary>
   ''' m_bRead and m_bWrite have no initializer and take the Boolean default of False.
   ''' </summary>
   Private m_bRead As Boolean
   Private m_bWrite As Boolean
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
   ''' <summary>
   ''' ModuleName is backed by m_sServiceName and RangeName by m_sField, so searches for either
   ''' property by field name must use those fields.
   ''' </summary>
   Public Property ModuleName() As String
      Get
         Return m_sServiceName
      End Get
      Set(value As String)
         m_sServiceName = value.Trim()
      End Set
   End Property
   Public Property RangeName() As String
      Get
         Return m_sField
      End Get
      Set(value As String)
         ' No check ties RoleID, Company, ModuleName and RangeName together; each is stored on its
         ' own after trimming, and an all-blank value such as "   " becomes an empty string.
         m_sField = value.Trim()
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
   Public Property ReadPermission() As Boolean
      Get
         Return m_bRead
      End Get
      Set(value As Boolean)
         m_bRead = value
      End Set
   End Property
   Public Property WritePermission() As Boolean
      Get
         Return m_bWrite
      End Get
      Set(value As Boolean)
         m_bWrite = value
      End Set
   End Property
   ''' <summary>
   ''' Assigning ErrorMessage does not set HasError, so the two can disagree unless the caller sets
   ''' both.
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
         ' Trim already returns a String, so ToString adds nothing, and a message of only spaces
         ' is stored as an empty string.
         m_sErrorMessage = value.Trim().ToString()
      End Set
   End Property
End Class
