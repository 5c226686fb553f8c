Imports Autofac
Imports Autofac.Events
Imports Prilelia.Excelerator
Imports Prilelia.Excelerator.Authentication
Imports Prilelia.Excelerator.Authentication.Core
Imports Prilelia.Excelerator.Enterprise.Clients.POReceipts
Imports Prilelia.Excelerator.Enterprise.Common.Service.Core
Imports Xunit

Namespace EnterpriseClients

    Public Class EnterpriseModuleTests
        Implements IClassFixture(Of Authentication.EnterpriseServerFixture)

        Public Sub New(fixture As Authentication.EnterpriseServerFixture)
        End Sub

        ''' <summary>The sign-in as the Enterprise container joins it; the token header is shared.</summary>
        Private Shared Function LogIn(user As String, password As String) As AuthenticationProvider
            Dim headers = New MessageHeaderProvider()
            Dim provider = New AuthenticationProvider() With {
                .MessageHeaderProvider = headers,
                .LoginMessageInspector = New MessageInspector() With {.MessageHeaderProvider = headers}}
            Dim crypt = New clsAES With {.Key = "YOUR_AES_KEY"}
            Assert.True(provider.Login(False, crypt.StringEncrypt(user), crypt.StringEncrypt(password), Nothing))
            Return provider
        End Function

        ''' <summary>The PO receipts module as the Enterprise loader makes it after the log-in, on a receipt sheet.</summary>
        Private Shared Function ReceiptsModule(provider As AuthenticationProvider, excel As Microsoft.Office.Interop.Excel.Application) As Prilelia.Excelerator.POReceipts.Excelerator
            Dim sheet = CType(excel.Workbooks.Add().ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
            For Each range In {("POReceiptBatchDTO.Supplier", "$B$1"), ("POReceiptDTO.PONumber", "$B$2"),
                               ("POReceiptDTO.POLineNumber", "$A$5:$A$8"), ("POReceiptDetailDTO.ReceivedQty", "$D$5:$D$8")}
                excel.ActiveWorkbook.Names.Add(sheet.Name & "__" & range.Item1, "=" & sheet.Name & "!" & range.Item2)
            Next
            Dim addin As New ContainerBuilder()
            addin.RegisterEventing()
            addin.RegisterType(Of ExceleratorFactoryBase.GlobalEventHandler)().As(Of ExceleratorFactoryBase.GlobalEventHandler, IHandleEvent(Of Prilelia.Excelerator.Types.Events.IGlobalEvent))().InstancePerLifetimeScope()
            addin.RegisterInstance(excel).As(Of Microsoft.Office.Interop.Excel.Application)()
            Dim factory = New ExceleratorPOReceiptsFactory() With {.ApplicationDetail = provider.Applications.Single(Function(a) a.Name = "POReceipts")}
            Return CType(CType(factory, IExceleratorFactory).CreateExcelerator(addin.Build()), Prilelia.Excelerator.POReceipts.Excelerator)
        End Function

        <Fact>
        Public Sub AfterTheLogInTheReceiptsModuleIsMadeWithTheServersMetadata()
            Dim provider = LogIn("CLERK", "clerk")
            Dim receipts = ReceiptsModule(provider, New Microsoft.Office.Interop.Excel.Application())
            Assert.NotNull(receipts.POReceiptsAPI)
            Assert.NotEmpty(receipts.MetaDataSource.GetMetaData())
            provider.Logout()
        End Sub

        <Fact>
        Public Sub AReceiptValidatedThroughTheServerIsRefusedByItsLicenceCheck()
            Dim provider = LogIn("CLERK", "clerk")
            Dim excel As New Microsoft.Office.Interop.Excel.Application()
            Dim receipts = ReceiptsModule(provider, excel)
            Dim sheet = CType(excel.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
            For Each cell In {("B1", CObj("S001")), ("B2", CObj("PO0001")), ("A5", CObj(1)), ("D5", CObj(2))}
                sheet.Range(cell.Item1).Select()
                sheet.Range(cell.Item1).Value = cell.Item2
            Next

            Dim refused = Assert.ThrowsAny(Of Exception)(Sub() receipts.ValidateBatch())

            Assert.IsAssignableFrom(Of System.ServiceModel.FaultException)(refused)
            Assert.Contains("Product not licenced", refused.Message)
            provider.Logout()
        End Sub

    End Class

End Namespace
