Imports System.Diagnostics
Imports System.IO
Imports Xunit

Namespace Authentication

    ''' <summary>
    ''' The central server for the tests: the stand-in in its own process on port 8096 (App.config),
    ''' on a copy of its data file, with the companies' database started and its port handed on as
    ''' the start does.
    ''' </summary>
    Public Class EnterpriseServerFixture
        Implements IDisposable

        Private ReadOnly _server As Process
        Public ReadOnly DataFile As String

        Public Sub New()
            Dim root = AppDomain.CurrentDomain.BaseDirectory
            Do Until Directory.Exists(Path.Combine(root, "stubs/EnterpriseServer"))
                root = Path.GetDirectoryName(root.TrimEnd("/"c))
            Loop
            Dim exe = Path.Combine(root, "build/ixlevo/Prilelia.EnterpriseServer.StandIn.exe")
            DataFile = Path.Combine(Path.GetTempPath(), "EnterpriseData-" & Guid.NewGuid().ToString("N") & ".json")
            File.Copy(Path.Combine(root, "stubs/EnterpriseServer/EnterpriseData.json"), DataFile)
            Using database = Process.Start(New ProcessStartInfo("bash", "scripts/ixlevo-db.sh start") With {.WorkingDirectory = root, .UseShellExecute = False})
                database.WaitForExit()
            End Using
            Dim databasePort = If(Environment.GetEnvironmentVariable("IXLEVO_DB_PORT"), "3307")
            _server = Process.Start(New ProcessStartInfo("mono", """" & exe & """ """ & DataFile & """ 8096 " & databasePort) With {
                .UseShellExecute = False, .RedirectStandardOutput = True})
            Dim line As String
            Do
                line = _server.StandardOutput.ReadLine()
            Loop Until line Is Nothing OrElse line.Contains("stand-in at")
            Dim unused = _server.StandardOutput.ReadToEndAsync()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not _server.HasExited Then _server.Kill()
            File.Delete(DataFile)
        End Sub
    End Class

End Namespace
