Imports System.Diagnostics
Imports System.IO
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Xunit

Namespace IxleVoCommon

    ''' <summary>The demo company's system keys (sysdirm), reset by scripts/ixlevo-db.sh.</summary>
    <Collection("IxleVo company")>
    Public Class SystemKeyTests

        ''' <summary>
        ''' Finds the folder holding scripts/ixlevo-db.sh by walking up from the test's base
        ''' directory one parent at a time, resets the demo database with that script, and only then
        ''' builds the key DAO, so every test that calls this starts from the reset key values
        ''' rather than from what an earlier test wrote.
        ''' </summary>
        Private Shared Function CompanyKeys() As SystemKeyDAO
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            While Not File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh"))
                ' TrimEnd drops a trailing separator first, because GetDirectoryName of
                ' ".../bin/Debug/" gives ".../bin/Debug" itself, while ".../bin/Debug" gives
                ' ".../bin".
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            ' UseShellExecute False starts bash directly in root, so the relative script path
            ' resolves against WorkingDirectory.
            Using reset = Process.Start(New ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") With {.WorkingDirectory = root, .UseShellExecute = False})
                reset.WaitForExit()
                ' A failed reset stops the test here, before any key is read from a half-reset
                ' database.
                Assert.Equal(0, reset.ExitCode)
            End Using
            Dim provider As New SageDBProvider(Spring.Data.Common.DbProviderFactory.GetDbProvider("TSqlOnMariaDb")) With {
                .ConnectionString = "Server=" & Path.Combine(root, "build", "ixlevo-db", "mysqld.sock") & ";Database=ixlevo;User ID=ixlevo;Password=ixlevo"}
            Return New SystemKeyDAO() With {.AdoTemplate = New Spring.Data.Generic.AdoTemplate(provider)}
        End Function

        <Fact>
        Public Sub KeysAreReadTypedAndWrittenBack()
            Dim keys = CompanyKeys()
            Assert.Equal("GBP", keys.GetString("NLBASECURR"))
            Assert.Equal(CShort(12), keys.GetShort("LASTPERIOD"))
            Assert.False(keys.GetBool("PR_INSTAL"))
            ' A missing key with a default gives the default, while GetString on the same missing
            ' key throws.
            Assert.True(keys.GetBool("NOSUCHKEY", True))
            Assert.Equal("System key:NOSUCHKEY not found", Assert.Throws(Of SystemKeyMissingException)(Sub() keys.GetString("NOSUCHKEY")).Message)
            ' Only YES or NO are booleans, whatever default is given.
            Assert.Throws(Of SystemKeyException)(Sub() keys.GetBool("NLBASECURR", False))

            ' The first call creates TESTKEY and the second updates it, so reading back gives the
            ' later value.
            keys.UpdateOrCreateKey("TESTKEY", "A1")
            keys.UpdateOrCreateKey("TESTKEY", "B2")
            Assert.Equal("B2", keys.GetString("TESTKEY"))
        End Sub

        <Fact>
        Public Sub ProjectsAreTakenFromTheKeysAndRefusedBeforeVersion6()
            Dim keys = CompanyKeys()
            Dim config As New SageConfig() With {.Policy = keys, .Sage500Version = 5}
            Dim projects As New ProjectConfiguration() With {.ProjectProvider = keys, .SageConfig = config}
            ' No CODDA0370 key exists after the reset, so the project reads as off.
            Assert.False(projects.DA0370)
            keys.CreateKey("CODDA1170", "YES", "")
            ' With the key set to YES, DA1170 still throws because Sage500Version is 5, while
            ' DA1484 below is allowed at the same version.
            Assert.Throws(Of ProjectNotAllowedException)(Function() projects.DA1170)
            keys.CreateKey("CODDA1484", "YES", "")
            Assert.True(projects.DA1484)
            ' Mandatory on the 1000 edition without asking the keys.
            config.IsSage1000 = True
            Assert.True(projects.DA0370)
        End Sub
    End Class
End Namespace
