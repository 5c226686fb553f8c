Imports System.Diagnostics
Imports System.IO
Imports Autofac
Imports Autofac.Events
Imports Prilelia.API.Common.MetaData
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Types.Browse
Imports Prilelia.Excelerator.Types.Configuration
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.Excelerator.UI.BrowseCore
Imports Prilelia.IxleVo.Common.SageConfiguration
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Spring.Context.Support
Imports Xunit

Namespace IxleVoFinanceBrowse

    ''' <summary>The invoice sheet's ranges: the invoice's customer and name.</summary>
    Public Class InvoiceExcelMetaDataSource
        Implements IExcelMetaDataSource
        ''' <summary>
        ''' Account and Name are the only two fields, with Account as the key range. Their names
        ''' match the workbook names InvoiceSheet defines as
        ''' "&lt;sheet&gt;__SLInvoiceDTO.&lt;field&gt;", which is how the fields find their cells.
        ''' </summary>
        Public Function GetMetaData() As ExcelBasicMetaData Implements IExcelMetaDataSource.GetMetaData
            Dim metaData As New ExcelBasicMetaData()
            metaData.MetaDataFields.Add(Function(x As SLInvoiceDTO) x.Account, HeadDetailInd.HeaderDetail, "")
            metaData.MetaDataFields.Add(Function(x As SLInvoiceDTO) x.Name, HeadDetailInd.HeaderDetail, "")
            metaData.KeyRange = "SLInvoiceDTO.Account"
            Return metaData
        End Function
    End Class

    Public Class InvoiceMetaDataSource
        Implements IMetaDataSource
        Public Function GetMetaData() As MetaDataDefinition Implements IMetaDataSource.GetMetaData
            ' The metadata definition is read from SLInvoiceBaseDTO by DTOUtils, not built field
            ' by field.
            Return DTOUtils.GetDTOInformation(GetType(SLInvoiceBaseDTO))
        End Function
    End Class

    Public Class InvoiceOptionsService
        Inherits Prilelia.Excelerator.TransactionsExOptionsServiceBase
        Protected Overrides ReadOnly Property ApplicationName As String = "IxleVoLookupTests"
    End Class

    ''' <summary>
    ''' An SL invoice sheet in Excel with the client objects of a module's scope, and the customer
    ''' module's look-ups as its definitions join them, on the demo company's database.
    ''' </summary>
    Public Class InvoiceSheet
        Public ReadOnly Property Excel As New Microsoft.Office.Interop.Excel.Application()
        Public ReadOnly Property Scope As IContainer
        Public ReadOnly Property BrowseAPI As IFinanceBrowseAPI

        Public Sub New()
            ' Walks up from the test's base directory, one parent at a time, until a folder
            ' holding scripts/ixlevo-db.sh is found.
            Dim root As String = AppDomain.CurrentDomain.BaseDirectory
            While Not File.Exists(Path.Combine(root, "scripts", "ixlevo-db.sh"))
                root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
            End While
            ' Runs the reset script with bash from that folder and waits for it, so the database
            ' is in its known state before anything connects.
            Using reset = Process.Start(New ProcessStartInfo("bash", "scripts/ixlevo-db.sh reset") With {.WorkingDirectory = root, .UseShellExecute = False})
                reset.WaitForExit()
            End Using
            ' The validation parser must be registered before the XML context reads the customer
            ' object definitions that use its namespace.
            Spring.Objects.Factory.Xml.NamespaceParserRegistry.RegisterParser(GetType(Prilelia.API.Framework.Validation.PrileliaValidationParser))
            ' The context is built with refresh off, so the licence check can be registered as the
            ' "LicenceCheck" singleton before Refresh creates the objects.
            Dim context As New XmlApplicationContext(False, Nothing, "assembly://Prilelia.IxleVo.Customer2.Validation/Prilelia.IxleVo.Customer2.Validation/CustomerObjects.xml")
            context.ObjectFactory.RegisterSingleton("LicenceCheck", New Prilelia.Licence.Online.StandardLicenceCheck())
            context.Refresh()
            ' After Refresh, the SageDBProvider is pointed at the MariaDB provider through the
            ' socket under build/ixlevo-db.
            Dim provider = DirectCast(context.GetObject("SageDBProvider"), SageDBProvider)
            provider.TargetDbProvider = Spring.Data.Common.DbProviderFactory.GetDbProvider("TSqlOnMariaDb")
            provider.ConnectionString = "Server=" & Path.Combine(root, "build", "ixlevo-db", "mysqld.sock") & ";Database=ixlevo;User ID=ixlevo;Password=ixlevo"
            BrowseAPI = DirectCast(context.GetObject("CustomerBrowseAPI"), IFinanceBrowseAPI)

            Dim sheet = CType(Excel.Workbooks.Add().ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)
            Excel.ActiveWorkbook.Names.Add(sheet.Name & "__SLInvoiceDTO.Account", "=" & sheet.Name & "!$A$2:$A$4")
            Excel.ActiveWorkbook.Names.Add(sheet.Name & "__SLInvoiceDTO.Name", "=" & sheet.Name & "!$B$2:$B$4")
            Dim builder As New ContainerBuilder()
            builder.RegisterEventing()
            builder.RegisterInstance(Excel).As(Of Microsoft.Office.Interop.Excel.Application)()
            builder.RegisterModule(New Prilelia.Excelerator.ExceleratorObjectBindings())
            builder.RegisterModule(New Prilelia.Excelerator.Excel.ObjectBindings())
            builder.RegisterType(Of InvoiceMetaDataSource)().As(Of IMetaDataSource)()
            builder.RegisterType(Of InvoiceExcelMetaDataSource)().As(Of IExcelMetaDataSource)()
            ' One options service for the container, so every resolve shares its settings.
            builder.RegisterType(Of InvoiceOptionsService)().As(Of IOptionsConfigurationService)().SingleInstance()
            Scope = builder.Build()
        End Sub

        ''' <summary>
        ''' Each call gives a new browse settings service together with the container's spreadsheet
        ''' IO, range cache and event publisher.
        ''' </summary>
        Public Function BrowseParams() As IBrowseExceleratorBaseParams
            Return New BrowseExceleratorBaseParams(New Prilelia.Excelerator.Configuration.BrowseSettingsService(), Scope.Resolve(Of SpreadsheetIOAPI)(),
                                                   Scope.Resolve(Of IReadonlyRangeGroupStatusCache)(), Scope.Resolve(Of IEventPublisher)())
        End Function

        Public Function Cell(address As String) As Object
            ' Reads from the active sheet, which is the one the constructor added.
            Return CType(Excel.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet).Range(address).Value
        End Function
    End Class

    ''' <summary>
    ''' The customer look-up as fast entry runs it for a typed value: the rows of its data the value
    ''' matches, each copied into the sheet from the given line of its range (the first is 1). (The browse's own DisplayBrowse can't
    ''' run under Mono: it names WPF's Window.)
    ''' </summary>
    Public Class TypedCustomer
        Inherits Prilelia.Excelerator.IxleVo.Finance.Browse.Customers(Of SLInvoiceDTO)

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Public Function Lookup(value As String, row As Integer) As Integer
            Dim matches = FilterRecord(value, GetData())
            For Each match As Account.AccountDownloadDTO In matches
                CopyResults(row, match)
                row += 1
            Next
            Return matches.Count
        End Function
    End Class

    Public Class LookupTests
        Implements IClassFixture(Of InvoiceSheet)

        Private ReadOnly _sheet As InvoiceSheet

        Public Sub New(sheet As InvoiceSheet)
            _sheet = sheet
        End Sub

        <Fact>
        Public Sub ACustomerTypedIntoTheRowIsLookedUpFromTheCompany()
            Dim browse As New TypedCustomer(_sheet.BrowseParams()) With {.FinanceBrowseAPI = _sheet.BrowseAPI, .UseAddress = False}

            Assert.Equal(1, browse.Lookup("C002", 2))
            Assert.Equal({Nothing, "C002", "Beacon Supplies"}, {_sheet.Cell("A2"), _sheet.Cell("A3"), _sheet.Cell("B3")})

            Assert.Equal(2, browse.Lookup("C00", 1))
            Assert.Equal({"C001", "Anchor Trading"}, {_sheet.Cell("A2"), _sheet.Cell("B2")})
        End Sub
    End Class
End Namespace
