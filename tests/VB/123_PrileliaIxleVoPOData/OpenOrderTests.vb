Imports System.Diagnostics
Imports System.IO
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Prilelia.IxleVo.POData
Imports Xunit

Namespace IxleVoPOData

    <Collection("IxleVo company")>
    Public Class OpenOrderTests

        <Fact>
        Public Sub OpenOrdersComeWithTheirOutstandingLines()
            ' Walks up from the base directory to the folder holding scripts/ixlevo-db.sh and
            ' resets the database before reading.
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            While Not File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh"))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Using reset = Process.Start(New ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") With {.WorkingDirectory = root, .UseShellExecute = False})
                reset.WaitForExit()
            End Using
            Dim provider As New SageDBProvider(Spring.Data.Common.DbProviderFactory.GetDbProvider("TSqlOnMariaDb")) With {
                .ConnectionString = "Server=" & Path.Combine(root, "build", "ixlevo-db", "mysqld.sock") & ";Database=ixlevo;User ID=ixlevo;Password=ixlevo"}
            ' Keys and orders share one template, whose readers are wrapped in
            ' NullMappingDataReader.
            Dim template As New Spring.Data.Generic.AdoTemplate(provider) With {.DataReaderWrapperType = GetType(Prilelia.API.Framework.Data.NullMappingDataReader)}
            Dim keys As New SystemKeyDAO() With {.AdoTemplate = template}
            ' The config reads its policy from the key DAO on the same database, at version 5.
            Dim orders As New POOrderDAO() With {.AdoTemplate = template, .SageConfig = New SageConfig() With {.Policy = keys, .Sage500Version = 5}}

            Dim order = Assert.Single(orders.GetOpenOrdersAndDetails("S001", {"P"}))
            Assert.Equal("PO0001", order.OrderNumber)
            Dim line = Assert.Single(order.PODetailDTOList)
            Assert.Equal("WIDGET", line.Product)
            ' The outstanding quantity is ordered minus received, in stock units: 6.
            Assert.Equal(6.0, line.QtyOrdered.Stock.Value - line.QtyReceived.Stock.Value)

            ' A supplier without open orders gives an empty list, not an error.
            Assert.Empty(orders.GetOpenOrdersAndDetails("S999", {"P"}))
        End Sub
    End Class
End Namespace
