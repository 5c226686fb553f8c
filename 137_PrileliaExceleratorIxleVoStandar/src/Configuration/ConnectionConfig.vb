Imports Prilelia.Excelerator.Configuration
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Configuration

''' <summary>
''' The connections file: the ConnectionSection in the user's Excelerator configuration, created
''' with SQL Server connections when the user has none yet.
''' </summary>
Public Class ConnectionConfig
    Inherits ExBaseConfiguration(Of ConnectionSection)
    Implements IConnectionConfig

    ''' <summary>
    ''' The name of the section that GetSettings and SaveSettings read and write.
    ''' </summary>
    Protected Overrides ReadOnly Property SectionName As String
        Get
            Return "ConnectionSection"
        End Get
    End Property

    Public Function GetSection() As ConnectionSection Implements IConnectionConfig.GetSection
        ' SetDefaultConnection is passed as the callback that fills a new section with its
        ' defaults.
        Return GetSettings(AddressOf SetDefaultConnection)
    End Function

    Public Sub SetDefaultConnection(currentSection As ConnectionSection) Implements IConnectionConfig.SetDefaultConnection
        ' New sections use the company connection, not the master one, and set both connections to
        ' SQL Server.
        currentSection.UseMaster = False
        currentSection.SageConnectionConfig.DatabaseType = DatabaseTypeEnum.MSSQL
        currentSection.MasterConnectionConfig.DatabaseType = DatabaseTypeEnum.MSSQL
    End Sub

    Public Sub SaveSection(connSettings As ConnectionSection) Implements IConnectionConfig.SaveSection
        ' The given settings are copied into the stored section rather than replacing it.
        SaveSettings(Sub(section) section.CopyFrom(connSettings))
    End Sub
End Class

End Namespace
