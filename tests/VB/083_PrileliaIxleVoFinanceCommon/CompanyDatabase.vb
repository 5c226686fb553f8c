Imports System.Diagnostics
Imports System.IO
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Spring.Context.Support
Imports Xunit

Namespace IxleVoFinance

    ''' <summary>
    ''' The demo company's database (scripts/ixlevo-db.sh reset: started if needed, schema and demo
    ''' data loaded afresh) and the finance objects as their shared definitions wire them, pointed
    ''' at it as the loader points them at the selected company.
    ''' </summary>
    Public Class CompanyDatabase
        Public ReadOnly Property Context As XmlApplicationContext

        Public Sub New()
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            While Not File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh"))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Dim script As New ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") With {.WorkingDirectory = root, .UseShellExecute = False}
            Using started = Process.Start(script)
                started.WaitForExit()
                If started.ExitCode <> 0 Then Throw New InvalidOperationException("scripts/ixlevo-db.sh reset failed")
            End Using
            Context = New XmlApplicationContext("assembly://Prilelia.IxleVo.Finance.Common/Prilelia.IxleVo.Finance.Common/FinanceCommonObjects.xml")
            Dim provider = DirectCast(Context.GetObject("SageDBProvider"), SageDBProvider)
            provider.TargetDbProvider = Spring.Data.Common.DbProviderFactory.GetDbProvider("TSqlOnMariaDb")
            provider.ConnectionString = "Server=" & Path.Combine(root, "build", "ixlevo-db", "mysqld.sock") & ";Database=ixlevo;User ID=ixlevo;Password=ixlevo"
        End Sub

        Public Function GetObject(Of T)(name As String) As T
            Return DirectCast(Context.GetObject(name), T)
        End Function
    End Class

    <CollectionDefinition("IxleVo company")>
    Public Class CompanyCollection
        Implements ICollectionFixture(Of CompanyDatabase)
    End Class
End Namespace
