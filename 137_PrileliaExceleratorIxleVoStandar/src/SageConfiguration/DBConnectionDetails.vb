Imports System.ComponentModel
Imports System.Configuration
Imports System.Data.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Global.Prilelia.IxleVo.Common.SageConfiguration

    ''' <summary>
    ''' The details of a database connection as the connections file keeps them: server, database,
    ''' user and password (or trusted login), the kind of database and its provider, and the owner
    ''' of the ERP's tables. EncryptedPassword is not kept; callers set it for whoever needs the
    ''' password encrypted.
    ''' </summary>
    Public Class DBConnectionDetails
        Inherits ConfigurationElement
        Implements IDBConnectionDetails, INotifyPropertyChanged

        ''' <summary>
        ''' Raised by SetValue for each property kept in the element's bag, and by nothing else, so
        ''' a bound form sees edits; EncryptedPassword never raises it.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Writes into the ConfigurationElement's property bag under the same name as the
        ''' property's ConfigurationProperty attribute, so the two strings must match exactly. The
        ''' event is raised even when the new value equals the old one.
        ''' </summary>
        Private Sub SetValue(name As String, value As Object)
            Me(name) = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        End Sub

        <ConfigurationProperty("Server", DefaultValue:="")>
        Public Property Server As String
            Get
                ' A property never set reads back as its attribute's DefaultValue, here "", so the
                ' getter does not return Nothing for an empty element.
                Return CStr(Me("Server"))
            End Get
            Set(value As String)
                SetValue("Server", value)
            End Set
        End Property

        <ConfigurationProperty("DatabaseName", DefaultValue:="")>
        Public Property DatabaseName As String
            Get
                Return CStr(Me("DatabaseName"))
            End Get
            Set(value As String)
                SetValue("DatabaseName", value)
            End Set
        End Property

        <ConfigurationProperty("UserName", DefaultValue:="")>
        Public Property UserName As String
            Get
                Return CStr(Me("UserName"))
            End Get
            Set(value As String)
                SetValue("UserName", value)
            End Set
        End Property

        <ConfigurationProperty("Password", DefaultValue:="")>
        Public Property Password As String
            Get
                ' Kept in the bag as plain text, like the other properties; GetConnectionString
                ' writes it only when UseTrusted is False.
                Return CStr(Me("Password"))
            End Get
            Set(value As String)
                SetValue("Password", value)
            End Set
        End Property

        <ConfigurationProperty("SavePassword", DefaultValue:=False)>
        Public Property SavePassword As Boolean
            Get
                Return CBool(Me("SavePassword"))
            End Get
            Set(value As Boolean)
                SetValue("SavePassword", value)
            End Set
        End Property

        <ConfigurationProperty("UseTrusted", DefaultValue:=False)>
        Public Property UseTrusted As Boolean
            Get
                ' When True, GetConnectionString writes "Integrated Security" and leaves UserName
                ' and Password out of the string.
                Return CBool(Me("UseTrusted"))
            End Get
            Set(value As Boolean)
                SetValue("UseTrusted", value)
            End Set
        End Property

        <ConfigurationProperty("MultiSubnetFailover", DefaultValue:=False)>
        Public Property MultiSubnetFailover As Boolean
            Get
                ' GetConnectionString adds the key only when this is True.
                Return CBool(Me("MultiSubnetFailover"))
            End Get
            Set(value As Boolean)
                SetValue("MultiSubnetFailover", value)
            End Set
        End Property

        <ConfigurationProperty("DatabaseType", DefaultValue:=DatabaseTypeEnum.MSSQL)>
        Public Property DatabaseType As DatabaseTypeEnum Implements IDBConnectionDetails.DatabaseType
            Get
                ' The stored value is cast back to the enum; an element never set reads as MSSQL
                ' from the attribute's default.
                Return CType(Me("DatabaseType"), DatabaseTypeEnum)
            End Get
            Set(value As DatabaseTypeEnum)
                SetValue("DatabaseType", value)
            End Set
        End Property

        <ConfigurationProperty("SQLOwner", DefaultValue:="")>
        Public Property SQLOwner As String Implements IDBConnectionDetails.SQLOwner
            Get
                Return CStr(Me("SQLOwner"))
            End Get
            Set(value As String)
                SetValue("SQLOwner", value)
            End Set
        End Property

        ''' <summary>
        ''' The Spring.Data provider name the connection is opened through.
        ''' </summary>
        <ConfigurationProperty("Provider", DefaultValue:="System.Data.SqlClient")>
        Public Property Provider As String
            Get
                ' Passed unchanged to Spring.Data's DbProviderFactory.GetDbProvider in
                ' TestConnectionString; the default is the SQL Server client.
                Return CStr(Me("Provider"))
            End Get
            Set(value As String)
                SetValue("Provider", value)
            End Set
        End Property

        ''' <summary>
        ''' An ordinary auto-property outside the property bag: it is not saved with the element,
        ''' raises no PropertyChanged and is not copied by CopyFrom.
        ''' </summary>
        Public Property EncryptedPassword As String

        ''' <summary>
        ''' Returning False lets the setters write into the bag even on an element that would
        ''' otherwise report itself read-only.
        ''' </summary>
        Public Overrides Function IsReadOnly() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' For example "Data Source=srv;Initial Catalog=db;User ID=u;Password=p", or with
        ''' "Integrated Security=True" in place of the user and password for a trusted login.
        ''' </summary>
        Public Function GetConnectionString() As String
            ' The builder's indexer quotes values that need it, so a password such as "a;b" is
            ' written quoted and cannot start a new key.
            Dim builder As New DbConnectionStringBuilder
            builder("Data Source") = Server
            builder("Initial Catalog") = DatabaseName
            If UseTrusted Then
                builder("Integrated Security") = True
            Else
                builder("User ID") = UserName
                builder("Password") = Password
            End If
            ' With the option off, the key is left out rather than written as False.
            If MultiSubnetFailover Then builder("MultiSubnetFailover") = True
            Return builder.ConnectionString
        End Function

        ''' <summary>
        ''' Opens and closes a connection through the provider; the provider's error (a refused
        ''' password, a database that does not exist) is thrown.
        ''' </summary>
        Public Sub TestConnectionString()
            ' The provider is resolved by name before any connection is made, so an unknown
            ' Provider fails here, not at Open.
            Dim dbProvider = Spring.Data.Common.DbProviderFactory.GetDbProvider(Provider)
            dbProvider.ConnectionString = GetConnectionString()
            ' Success means no exception: the connection is opened and then closed and disposed by
            ' Using, even when Open throws.
            Using connection = dbProvider.CreateConnection()
                connection.Open()
            End Using
        End Sub

        ''' <summary>
        ''' Every bag property goes through its setter, so each raises PropertyChanged on this
        ''' object; EncryptedPassword is not copied, and a Nothing source throws on its first read.
        ''' </summary>
        Public Sub CopyFrom(source As DBConnectionDetails)
            Server = source.Server
            DatabaseName = source.DatabaseName
            UserName = source.UserName
            Password = source.Password
            SavePassword = source.SavePassword
            UseTrusted = source.UseTrusted
            MultiSubnetFailover = source.MultiSubnetFailover
            DatabaseType = source.DatabaseType
            SQLOwner = source.SQLOwner
            Provider = source.Provider
        End Sub
    End Class

    ''' <summary>
    ''' The database (table prefix) of one ERP module in the company's connection.
    ''' </summary>
    Public Class ModuleConfig
        Inherits ConfigurationElement
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' The modules of the central companies table's columns (NLDatabase ... STDatabase).
        ''' </summary>
        Private Shared ReadOnly ModuleCodes As New Dictionary(Of String, SageModules) From {
            {"NL", SageModules.NominalLedger}, {"SL", SageModules.SalesLedger}, {"PL", SageModules.PurchaseLedger},
            {"PO", SageModules.PurchaseOrders}, {"PR", SageModules.Projects}, {"CE", SageModules.Ce}, {"ST", SageModules.Stock}}

        ''' <summary>
        ''' Raised by the two setters below with the property's name.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' CreateNewElement uses this constructor when the collection is read back from the
        ''' configuration file.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(moduleName As SageModules, configuration As String)
            Me.ModuleName = moduleName
            Me.Configuration = configuration
        End Sub

        ''' <summary>
        ''' The module by its code in the central companies table, e.g. "NL".
        ''' </summary>
        Public Sub New(moduleCode As String, configuration As String)
            ' The code is looked up with the dictionary's default case-sensitive comparer: "SL"
            ' gives SalesLedger, while "sl" or an unlisted code throws KeyNotFoundException.
            Me.New(ModuleCodes(moduleCode), configuration)
        End Sub

        ''' <summary>
        ''' Its string form is the key ModuleConfigCollection files each element under.
        ''' </summary>
        <ConfigurationProperty("ModuleName", IsKey:=True, IsRequired:=True)>
        Public Property ModuleName As SageModules
            Get
                Return CType(Me("ModuleName"), SageModules)
            End Get
            Set(value As SageModules)
                ' The value is written to the bag directly rather than through a shared helper,
                ' and the event follows the write.
                Me("ModuleName") = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ModuleName"))
            End Set
        End Property

        <ConfigurationProperty("Configuration", DefaultValue:="")>
        Public Property Configuration As String
            Get
                ' Reads "" for an element whose configuration was never set.
                Return CStr(Me("Configuration"))
            End Get
            Set(value As String)
                Me("Configuration") = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Configuration"))
            End Set
        End Property

        ''' <summary>
        ''' Returning False lets the setters write on an element loaded from the file.
        ''' </summary>
        Public Overrides Function IsReadOnly() As Boolean
            Return False
        End Function
    End Class

    ''' <summary>
    ''' The modules' databases, one per module.
    ''' </summary>
    Public Class ModuleConfigCollection
        Inherits ConfigurationElementCollection
        Implements IEnumerable(Of ModuleConfig)

        Protected Overrides Function CreateNewElement() As ConfigurationElement
            ' Empty element the configuration reader fills from the file's attributes.
            Return New ModuleConfig
        End Function

        Protected Overrides Function GetElementKey(element As ConfigurationElement) As Object
            ' The key is the enum member's name, for example NominalLedger becomes
            ' "NominalLedger", not the two-letter code.
            Return CType(element, ModuleConfig).ModuleName.ToString()
        End Function

        Public Sub Add(moduleConfig As ModuleConfig)
            ' The element is filed under the key from GetElementKey.
            BaseAdd(moduleConfig)
        End Sub

        Public Sub Clear()
            BaseClear()
        End Sub

        ''' <summary>
        ''' Expects the enum member's name as GetElementKey builds it, so Contains("NominalLedger")
        ''' finds the element and Contains("NL") does not.
        ''' </summary>
        Public Function Contains(moduleName As String) As Boolean
            Return BaseGet(moduleName) IsNot Nothing
        End Function

        ''' <summary>
        ''' Returning False lets Add and Clear change the collection after it is loaded.
        ''' </summary>
        Public Overrides Function IsReadOnly() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Copies the elements into a new list through the base class's untyped enumerator and
        ''' returns that list's enumerator, so a For Each over the collection gets typed
        ''' ModuleConfig items and walks this copy.
        ''' </summary>
        Public Overloads Function GetEnumerator() As IEnumerator(Of ModuleConfig) Implements IEnumerable(Of ModuleConfig).GetEnumerator
            Dim items As New List(Of ModuleConfig)
            For Each item As ModuleConfig In DirectCast(Me, System.Collections.IEnumerable)
                items.Add(item)
            Next
            Return items.GetEnumerator()
        End Function
    End Class
End Namespace
