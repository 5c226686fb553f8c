Imports System.Configuration
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Configuration

''' <summary>
''' The connection to the company's database, with the database (table prefix) of each ERP
''' module that has one of its own.
''' </summary>
Public Class SageConnectionConfig
    Inherits DBConnectionDetails
    Implements ISageConnection

    ''' <summary>
    ''' Nothing means the connection string is built from the details on each read.
    ''' </summary>
    Private _connectionString As String

    Public Event Reset() Implements ISageConnection.Reset

    ''' <summary>
    ''' The modules whose database can be given, by their names in SageModules.
    ''' </summary>
    Public ReadOnly Property AvailableModules As String() = {
        SageModules.NominalLedger.ToString(), SageModules.SalesLedger.ToString(), SageModules.PurchaseLedger.ToString(),
        SageModules.PurchaseOrders.ToString(), SageModules.Projects.ToString(), SageModules.Ce.ToString(), SageModules.Stock.ToString()}

    <ConfigurationProperty("Modules")>
    <ConfigurationCollection(GetType(ModuleConfig))>
    Public ReadOnly Property Modules As ModuleConfigCollection
        Get
            ' The module entries of this configuration element, stored under "Modules".
            Return CType(Me("Modules"), ModuleConfigCollection)
        End Get
    End Property

    Public ReadOnly Property ModuleConfigList As SageModuleConfigList Implements ISageConnection.ModuleConfigList
        Get
            ' A new list is built on each read, so changes made to it are not saved to the
            ' configuration. Two entries for the same module make Add throw, because the list is
            ' keyed by module.
            Dim list As New SageModuleConfigList
            For Each moduleConfig In Modules
                list.Add(New SageModuleConfig With {.ModuleName = moduleConfig.ModuleName, .ModulePrefix = moduleConfig.Configuration})
            Next
            Return list
        End Get
    End Property

    ''' <summary>
    ''' Private interface implementations that pass through to the base class's DatabaseType,
    ''' SQLOwner and Provider.
    ''' </summary>
    Private Property SageDatabaseType As DatabaseTypeEnum Implements IDBConnectionDetails.DatabaseType
        Get
            Return DatabaseType
        End Get
        Set(value As DatabaseTypeEnum)
            DatabaseType = value
        End Set
    End Property

    Private Property SageSQLOwner As String Implements IDBConnectionDetails.SQLOwner
        Get
            Return SQLOwner
        End Get
        Set(value As String)
            SQLOwner = value
        End Set
    End Property

    Private Property SageProvider As String Implements ISageConnection.Provider
        Get
            Return Provider
        End Get
        Set(value As String)
            Provider = value
        End Set
    End Property

    ''' <summary>
    ''' Built from the details (GetConnectionString) unless one is given.
    ''' </summary>
    Public Property ConnectionString As String Implements ISageConnection.ConnectionString
        Get
            ' An explicitly set string wins. While it is Nothing, GetConnectionString builds one
            ' from the details.
            Return If(_connectionString, GetConnectionString())
        End Get
        Set(value As String)
            _connectionString = value
        End Set
    End Property

    Public Overloads Sub CopyFrom(source As SageConnectionConfig)
        MyBase.CopyFrom(source)
        ' The module entries are replaced, not merged: the existing ones are cleared before the
        ' source's are copied as new elements.
        Modules.Clear()
        For Each moduleConfig In source.Modules
            Modules.Add(New ModuleConfig(moduleConfig.ModuleName, moduleConfig.Configuration))
        Next
        ' Raised after the copy is complete, so Reset listeners see the new settings.
        RaiseEvent Reset()
    End Sub
End Class

End Namespace
