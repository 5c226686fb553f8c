' Data contract linking a role, a company and a module to a set of access flags, with an error
' flag and message. Only the members marked DataMember take part in data-contract serialization.
' The HasError and ErrorMessage properties are left out, so they reset to their defaults after a
' round trip. UserAccessLevel is computed on each read from the NoAccess and Readonly flags rather
' than stored.
Imports System.Runtime.Serialization

<DataContractAttribute(Namespace:="http://www.vendor.example/IxleVo")> _
Public Class PrileliaRoleModuleInterface

   ''' <summary>
   ''' The constructor repeats the field initializers; _noAccess is not listed, but as a Boolean it
   ''' still starts False.
   ''' </summary>
   Public Sub New()
      _roleId = String.Empty
      _serviceName = String.Empty
      _allowRead = False
      _allowWrite = False
      _allowAllFields = False
   End Sub

   Private _roleId As String = String.Empty
   <DataMemberAttribute()> _
   Public Property RoleID() As String
      Get
         Return _roleId
      End Get
      Set(value As String)
         _roleId = value.Trim()
      End Set
   End Property

   Private _company As String = String.Empty
   <DataMemberAttribute()> _
   Public Property Company() As String
      Get
         Return _company
      End Get
      Set(value As String)
         _company = value.Trim()
      End Set
   End Property


   Private _serviceName As String = String.Empty
   <DataMemberAttribute()> _
   Public Property ModuleName() As String
      Get
         Return _serviceName
      End Get
      Set(value As String)
         _serviceName = value.Trim()
      End Set
   End Property

   ''' <summary>
   ''' Readonly reads and writes _allowRead, and this flag decides the Readonly result of
   ''' UserAccessLevel.
   ''' </summary>
   Private _allowRead As Boolean
   <DataMemberAttribute()> _
   Public Property [Readonly]() As Boolean
      Get
         Return _allowRead
      End Get
      Set(value As Boolean)
         _allowRead = value
      End Set
   End Property


   ''' <summary>
   ''' FieldLevelAccess reads and writes _allowWrite; UserAccessLevel does not consult it.
   ''' </summary>
   Private _allowWrite As Boolean
   <DataMemberAttribute()> _
   Public Property FieldLevelAccess() As Boolean
      Get
         Return _allowWrite
      End Get
      Set(value As Boolean)
         _allowWrite = value
      End Set
   End Property

   ''' <summary>
   ''' FullAccess is stored as given, but UserAccessLevel never reads it, so setting it alone does
   ''' not produce a FullAccess level.
   ''' </summary>
   Private _allowAllFields As Boolean
   <DataMemberAttribute()> _
   Public Property FullAccess() As Boolean
      Get
         Return _allowAllFields
      End Get
      Set(value As Boolean)
         _allowAllFields = value
      End Set
   End Property

   Private _noAccess As Boolean
   <DataMemberAttribute()> _
   Public Property NoAccess() As Boolean
      Get
         Return _noAccess
      End Get
      Set(value As Boolean)
         _noAccess = value
      End Set
   End Property

   Private _hasError As Boolean = False
   Public Property HasError() As Boolean
      Get
         Return _hasError
      End Get
      Set(value As Boolean)
         _hasError = value
      End Set
   End Property

   Private _errorMessage As String = String.Empty
   Public Property ErrorMessage() As String
      Get
         Return _errorMessage
      End Get
      Set(value As String)
         _errorMessage = value.Trim().ToString()
      End Set
   End Property

   ''' <summary>
   ''' NoAccess is checked first, then Readonly, and anything else yields FullAccess. For example,
   ''' NoAccess False, Readonly True and FullAccess True give Readonly; all three False give
   ''' FullAccess. This read-only property has no DataMember attribute, so it is recomputed after
   ''' deserialization.
   ''' </summary>
   Public ReadOnly Property UserAccessLevel() As UserAccessLevel
      Get
         If NoAccess Then
            Return UserAccessLevel.NoAccess
         Else
            If [Readonly] Then
               Return UserAccessLevel.Readonly
            Else
               Return UserAccessLevel.FullAccess
            End If
         End If
      End Get
   End Property
End Class
