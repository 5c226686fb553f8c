Public Enum DatabaseTypeEnum
    MSSQL
    Oracle
    PostgreSQL
    Informix
    SpecialiseReports
    SQLServer = MSSQL
    MSSQLServer = MSSQL
End Enum

''' <summary>
''' The database a connection points at: its kind and the owner (schema) of the ERP tables.
''' </summary>
Public Interface IDBConnectionDetails
    Property DatabaseType As DatabaseTypeEnum
    Property SQLOwner As String
End Interface
