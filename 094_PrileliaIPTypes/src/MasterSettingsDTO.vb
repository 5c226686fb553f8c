' Holds database connection settings, tracks whether any of them has changed since the flag was
' last cleared, and builds a connection string from them. Each setter passes the old and new
' values to InternalRaiseEvent before storing the new one, which is how the change flag sees the
' difference. Callers clear the flag with SetNotChanged and read it with IsChanged. CopyFrom
' writes the backing fields directly, so copying never raises the flag on the receiving instance.
Imports System.Data.Common
Imports System.Xml.Serialization

''' <summary>
''' XmlSerializer reads and writes this class under the root element PrileliaMasterDB, so renaming
''' it stops existing settings files from loading.
''' </summary>
<XmlRootAttribute("PrileliaMasterDB")> _
Public Class MasterSettingsDTO

#Region " Declarations "

    Dim _dbServer As String
    Dim _dbType As String
    Dim _dbName As String
    Dim _dbUserId As String
    Dim _password As String
    Dim _isChanged As Boolean = False

#End Region

#Region " Properties "

    Public Property Password() As String
        Get
            Return _password
        End Get
        Set(ByVal Value As String)
            ' The comparison must run before the assignment: once _password holds the new value,
            ' old and new would always look equal and no change would be recorded.
            InternalRaiseEvent(_password, Value)
            _password = Value
        End Set
    End Property

    Public Property DBUserId() As String
        Get
            Return _dbUserId
        End Get
        Set(ByVal Value As String)
            InternalRaiseEvent(_dbUserId, Value)
            _dbUserId = Value
        End Set
    End Property

    Public Property DBName() As String
        Get
            Return _dbName
        End Get
        Set(ByVal Value As String)
            InternalRaiseEvent(_dbName, Value)
            _dbName = Value
        End Set
    End Property

    Public Property DBType() As String
        Get
            Return _dbType
        End Get
        Set(ByVal Value As String)
            InternalRaiseEvent(_dbType, Value)
            _dbType = Value
        End Set
    End Property

    Public Property DBServer() As String
        Get
            Return _dbServer
        End Get
        Set(ByVal Value As String)
            InternalRaiseEvent(_dbServer, Value)
            _dbServer = Value
        End Set
    End Property

#End Region

#Region " Methods "

    Public Sub SetNotChanged()
        _isChanged = False
    End Sub

    Public Function IsChanged() As Boolean
        Return _isChanged
    End Function

    ''' <summary>
    ''' The flag is sticky: once True it stays True until SetNotChanged, even if a later set
    ''' restores the original value. A Nothing old value always counts as a change, so on a fresh
    ''' instance the first set of any property marks it changed. For example, setting DBName to Main
    ''' on a new object sets the flag, because the old value is Nothing. Setting Main again compares
    ''' Main with Main but finds the flag already True.
    ''' </summary>
    Protected Overridable Sub InternalRaiseEvent(ByVal oldValue As Object, ByVal newValue As Object)

        If Not _isChanged Then
            _isChanged = oldValue Is Nothing OrElse Not oldValue.Equals(newValue)
        End If

    End Sub

    ''' <summary>
    ''' Builds the string through DbConnectionStringBuilder, which joins key and value pairs with
    ''' semicolons and quotes values that contain delimiters. Only the catalogue, server, user and
    ''' password are written; DBType plays no part in the result.
    ''' </summary>
    Public Function GetConnectionString() As String
        Dim connectionString As String
        Dim csb As DbConnectionStringBuilder = New DbConnectionStringBuilder

        With csb
            .Clear()
            .Add("Initial Catalog", DBName)
            .Add("Data Source", DBServer)
            .Add("User ID", DBUserId)
            .Add("Password", Password)
            connectionString = .ConnectionString
        End With

        Return connectionString
    End Function
#End Region

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Method required by Satellite service responses  
    ''' </summary>
    ''' <remarks>Retuires since json serilizer cannot cope with inheritance and returns null data</remarks>
    Public Sub CopyFrom(ByVal masterDTO As MasterSettingsDTO)
        ' Assigns the backing fields rather than the properties, so this instance's change flag
        ' keeps whatever value it had. masterDTO must not be Nothing, or the With block throws.
        With masterDTO
            _dbName = .DBName
            _dbServer = .DBServer
            _dbType = .DBType
            _dbUserId = .DBUserId
            _password = .Password
        End With
    End Sub

#End Region

End Class
