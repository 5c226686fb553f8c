''' <summary>
''' Interface contracts that pair a Sage configuration with a Sage connection. The configuration
''' carries company, user, version and decimal-place details. The connection adds provider,
''' connection string, module settings and a reset notification to the database connection details.
''' </summary>
Public Interface ISageConfigAndConnection
       Property SageConfiguration() As ISageConfiguration
	Property SageConnection As ISageConnection
   End Interface

   Public Interface ISageConfiguration
       Inherits IPolicy
       ''' <summary>
       ''' The interface both inherits IPolicy and exposes a separate Policy property, so
       ''' implementers must supply both.
       ''' </summary>
       Property Policy As IPolicy
       ReadOnly Property Version() As String
       Function LocDp() As Integer
       Property SageCompany As String
       Property SageUserName As String
       ReadOnly Property Sage500Version As Short ' Excel on Sage 1000 formulas require version of Sage.
       ReadOnly Property IsSage1000 As Boolean
   End Interface

   Public Interface ISageConnection
       Inherits IDBConnectionDetails

       Property Provider As String
       Property ConnectionString() As String
       ReadOnly Property ModuleConfigList As SageModuleConfigList
       ''' <summary>
       ''' Handlers receive no arguments, so they must read any new state back from the connection's
       ''' properties.
       ''' </summary>
       Event Reset()
   End Interface
