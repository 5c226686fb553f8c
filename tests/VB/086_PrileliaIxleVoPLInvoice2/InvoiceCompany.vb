Imports System.Diagnostics
Imports System.IO
Imports Prilelia.API.Types.Core
Imports Prilelia.API.Types.Licence
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Spring.Context.Support

Namespace IxleVoPLInvoices

    ''' <summary>The only test double: the licence check the program hands in as "LicenceCheck".</summary>
    Public Class LicenceCheckDouble
        Implements ILicenceCheck

        Public Property Summary As New LicenceDataDTO() With {.IsLicenced = True, .LicenceType = LicenceType.Standard}

        Public Function GetLicenceSummary(productCode As String) As LicenceDataDTO Implements ILicenceCheck.GetLicenceSummary
            Return Summary
        End Function

        Public ReadOnly Property LicenceType As LicenceType = LicenceType.Standard Implements ILicenceCheck.LicenceType
    End Class

    ''' <summary>
    ''' The demo company's database, reset, and the PL invoices module as its definitions join it,
    ''' pointed at that database as the loader points the provider at the selected company.
    ''' </summary>
    Public Class InvoiceCompany
        Public ReadOnly Property Context As XmlApplicationContext
        Public ReadOnly Property Licence As New LicenceCheckDouble()

        Public Sub New()
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            While Not File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh"))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Using reset = Process.Start(New ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") With {.WorkingDirectory = root, .UseShellExecute = False})
                reset.WaitForExit()
                If reset.ExitCode <> 0 Then Throw New InvalidOperationException("scripts/ixlevo-db.sh reset failed")
            End Using
            ' The validation schema of the definitions, as the loader registers it before it reads them.
            Spring.Objects.Factory.Xml.NamespaceParserRegistry.RegisterParser(GetType(Prilelia.API.Framework.Validation.PrileliaValidationParser))
            Context = New XmlApplicationContext(False, Nothing, "assembly://Prilelia.IxleVo.PLInvoice2/Prilelia.IxleVo.PLInvoice2/PLInvoiceObjects.xml")
            Context.ObjectFactory.RegisterSingleton("LicenceCheck", Licence)
            Context.Refresh()
            Dim provider = DirectCast(Context.GetObject("SageDBProvider"), SageDBProvider)
            provider.TargetDbProvider = Spring.Data.Common.DbProviderFactory.GetDbProvider("TSqlOnMariaDb")
            provider.ConnectionString = "Server=" & Path.Combine(root, "build", "ixlevo-db", "mysqld.sock") & ";Database=ixlevo;User ID=ixlevo;Password=ixlevo"
        End Sub

        Public Function GetObject(Of T)(name As String) As T
            Return DirectCast(Context.GetObject(name), T)
        End Function
    End Class
End Namespace
