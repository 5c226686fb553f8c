' Carries the settings of one company database, including its server, owner and per-ledger
' database names, plus an error flag and message. Data-contract serialization carries only the
' members marked DataMember, while the Serializable attribute lets the runtime formatters store
' all the fields. The auto-properties have no initial values, so they start as Nothing, unlike
' ErrorMessage, which starts as String.Empty.
Imports System.Runtime.Serialization

<Serializable()> <DataContractAttribute(Namespace:="http://www.vendor.example")> _
Public Class PrileliaCompanyInterface
   Private m_sErrorMessage As String = String.Empty

   <DataMemberAttribute()>
   Public Property Company() As String
   <DataMemberAttribute()>
   Public Property DBName() As String
   <DataMemberAttribute()>
   Public Property Description() As String
   <DataMemberAttribute()>
   Public Property Server() As String
   <DataMemberAttribute()>
   Public Property System() As String
   <DataMemberAttribute()>
   Public Property Owner() As String
   <DataMemberAttribute()>
   Public Property NLDatabase() As String
   <DataMemberAttribute()>
   Public Property PLDatabase() As String
   <DataMemberAttribute()>
   Public Property PODatabase() As String
   <DataMemberAttribute()>
   Public Property OPDatabase() As String
   <DataMemberAttribute()>
   Public Property STDatabase() As String
   <DataMemberAttribute()>
   Public Property PRDatabase() As String
   <DataMemberAttribute()>
   Public Property CEDatabase() As String
   <DataMemberAttribute()>
   Public Property SLDatabase() As String
   <DataMemberAttribute()>
   Public Property Project() As String
   <DataMemberAttribute()>
   Public Property CBDatabase() As String
   <DataMemberAttribute()>
   Public Property RLDatabase() As String
   <DataMemberAttribute()>
   Public Property SKDatabase() As String
   <DataMemberAttribute()>
   Public Property Active() As Boolean
   <DataMemberAttribute()>
   Public Property HasError() As Boolean

   ''' <summary>
   ''' ErrorMessage carries no DataMember attribute, so a data-contract round trip keeps HasError
   ''' but drops the message.
   ''' </summary>
   Public Property ErrorMessage() As String
      Get
         Return m_sErrorMessage
      End Get
      Set(value As String)
         ' The setter trims the value; ToString then returns that same string. A Nothing value
         ' throws from Trim.
         m_sErrorMessage = value.Trim().ToString()
      End Set
   End Property

   ''' <summary>
   ''' DebugInfo fills the fourteen placeholders from fourteen properties. PODatabase, PRDatabase,
   ''' RLDatabase, Project, Active and the error members are left out. String.Format writes any
   ''' property that is still Nothing as empty text.
   ''' </summary>
   Public Function DebugInfo() As String
      Return String.Format("Company:{0} DbName:{1} Description:{2} Server:{3} System:{4} Owner{5} NLDatabase:{6} SLDatabase:{7} PLDatabase:{8} CBDatabase:{9} CEDatabase:{10} SKDatabase:{11} STDatabase:{12} OPDatabase:{13}", Company, DBName, Description, Server, System, Owner, NLDatabase, SLDatabase, PLDatabase, CBDatabase, CEDatabase, SKDatabase, STDatabase, OPDatabase)
   End Function

End Class
