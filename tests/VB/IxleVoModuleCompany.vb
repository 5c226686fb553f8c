Imports System.Diagnostics
Imports System.IO
Imports Prilelia.API.Types.Core
Imports Prilelia.API.Types.Licence
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Spring.Context.Support

Namespace IxleVoModules

    ''' <summary>The only test double: the licence check the program hands in as "LicenceCheck".</summary>
    Public Class LicenceCheckDouble
        Implements ILicenceCheck

        ''' <summary>
        ''' GetLicenceSummary returns this as it stands, which is Nothing until Licensed is called.
        ''' </summary>
        Public Property Summary As LicenceDataDTO

        Public Function GetLicenceSummary(productCode As String) As LicenceDataDTO Implements ILicenceCheck.GetLicenceSummary
            Return Summary
        End Function

        ''' <summary>
        ''' Always Standard, whatever Licensed sets.
        ''' </summary>
        Public ReadOnly Property LicenceType As LicenceType = LicenceType.Standard Implements ILicenceCheck.LicenceType

        ''' <summary>
        ''' Replaces the whole summary, so the last call decides the licence for every later check.
        ''' </summary>
        Public Sub Licensed(licensed As Boolean)
            Summary = New LicenceDataDTO() With {.IsLicenced = licensed, .LicenceType = LicenceType.Standard}
        End Sub
    End Class

    ''' <summary>
    ''' The IxleVo server modules' tests (079, 081, 082, 085, 086, 087, 088, 089, 099, 100, 113, 118, 120, 136; their props name this file):
    ''' the demo company's database, reset, and a module as its object definitions join it,
    ''' pointed at that database as the loader points the provider at the selected company.
    ''' </summary>
    Public MustInherit Class ModuleCompany
        Public ReadOnly Property Context As XmlApplicationContext
        ''' <summary>
        ''' Created with the fixture and registered before Refresh, so every object that asks for
        ''' "LicenceCheck" gets this one instance.
        ''' </summary>
        Public ReadOnly Property Licence As New LicenceCheckDouble()

        ''' <summary>
        ''' Subclasses pass the location of their module's object definitions.
        ''' </summary>
        Protected Sub New(definitions As String)
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            ' Walks up from the test binaries until it reaches the directory that holds the
            ' database script.
            While Not File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh"))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            ' Resets the demo database, and throws on a failed reset so that no test runs on the
            ' old data.
            Using reset = Process.Start(New ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") With {.WorkingDirectory = root, .UseShellExecute = False})
                reset.WaitForExit()
                If reset.ExitCode <> 0 Then Throw New InvalidOperationException("scripts/ixlevo-db.sh reset failed")
            End Using
            Spring.Objects.Factory.Xml.NamespaceParserRegistry.RegisterParser(GetType(Prilelia.API.Framework.Validation.PrileliaValidationParser))
            ' False defers building the objects until the licence check is registered.
            Context = New XmlApplicationContext(False, Nothing, definitions)
            Context.ObjectFactory.RegisterSingleton("LicenceCheck", Licence)
            Context.Refresh()
            Dim provider = GetObject(Of SageDBProvider)("SageDBProvider")
            ' Set after Refresh, on the provider the module's objects already hold, so their SQL
            ' runs against the MariaDB socket under the ixlevo user.
            provider.TargetDbProvider = Spring.Data.Common.DbProviderFactory.GetDbProvider("TSqlOnMariaDb")
            provider.ConnectionString = "Server=" & Path.Combine(root, "build", "ixlevo-db", "mysqld.sock") & ";Database=ixlevo;User ID=ixlevo;Password=ixlevo"
        End Sub

        ''' <summary>
        ''' DirectCast throws if the named object is not of type T.
        ''' </summary>
        Public Function GetObject(Of T)(name As String) As T
            Return DirectCast(Context.GetObject(name), T)
        End Function

        ''' <summary>
        ''' For statements that return no rows, such as inserts, run on the module's own template.
        ''' </summary>
        Public Sub Execute(sql As String)
            GetObject(Of Spring.Data.Generic.AdoTemplate)("SageAdoTemplate").ExecuteNonQuery(Data.CommandType.Text, sql)
        End Sub
    End Class
End Namespace
