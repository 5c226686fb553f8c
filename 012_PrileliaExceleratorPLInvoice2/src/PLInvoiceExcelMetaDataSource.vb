Imports Prilelia.Excelerator.IxleVo.Finance.Browse
Imports Prilelia.IxleVo.Finance.Types.PL

''' <summary>
''' The purchase invoice sheet on top of the finance batch layout: the invoice's supplier, due date,
''' our reference and authoriser, with the supplier, nominal code, VAT code and supplier analysis
''' look-ups. The browse properties are read when GetMetaData runs, so they are set first.
''' </summary>
Public Class PLInvoiceExcelMetaDataSource
    Inherits FinancialTransMetaDataSource(Of PLInvoiceBatchDTO, PLInvoiceDTO, PLInvoiceDetailDTO)

    Public Property SuppliersBrowse As Suppliers(Of PLInvoiceDTO)

    Public Property NominalCodesBrowse As NominalCodes(Of PLInvoiceDetailDTO)

    Public Property VATCodesBrowse As VATCodes(Of PLInvoiceDetailDTO)

    Public Property AnalysisCodesBrowse As PLAnalysisCodes

    Protected Overrides ReadOnly Property ItemGroupName As String
        Get
            Return "Invoice"
        End Get
    End Property

    Protected Overrides Function CreateItemNoRange() As ExcelBasicMetaDataField
        Dim itemNo = MyBase.CreateItemNoRange()
        itemNo.RangeHeading = "Invoice No."
        Return itemNo
    End Function

    ''' <summary>The API's layout of an invoice holds no user total, so the sheet has no total range.</summary>
    Protected Overrides Sub AddUserTotal(metaDataList As ExcelBasicMetaDataList)

    End Sub

    Protected Overrides Function CreateAccountRange() As ExcelBasicMetaDataField
        Dim supplier = MyBase.CreateAccountRange()
        supplier.RangeHeading = "Supplier"
        supplier.BrowseObject = SuppliersBrowse
        Return supplier
    End Function

    Public Overrides Function GetMetaData() As ExcelBasicMetaData
        Dim metaData = MyBase.GetMetaData()
        With metaData.MetaDataFields
            ' The API's layout of an invoice (PLInvoiceMetaDataSource) holds no year and no line
            ' description, so the sheet has no ranges for them.
            .Remove(Of PLInvoiceDTO)(Function(x) x.TransYear)
            .Remove(Of PLInvoiceDetailDTO)(Function(x) x.Description)
            .Add(Of PLInvoiceDTO)(Function(x) x.DueDate, HeadDetailInd.Header, "ItemGroup", "Due Date").BrowseObject = DateBrowse
            .Add(Of PLInvoiceDTO)(Function(x) x.OurReference, HeadDetailInd.Header, "ItemGroup", "Our Reference")
            .Add(Of PLInvoiceDTO)(Function(x) x.Authoriser, HeadDetailInd.Header, "ItemGroup", "Authoriser")
            .Item(Of PLInvoiceDTO)(Function(x) x.AnalysisCodes.Code1).BrowseObject = AnalysisCodesBrowse
            .Item(Of PLInvoiceDTO)(Function(x) x.AnalysisCodes.Code2).BrowseObject = AnalysisCodesBrowse
            .Item(Of PLInvoiceDTO)(Function(x) x.AnalysisCodes.Code3).BrowseObject = AnalysisCodesBrowse
            .Item(Of PLInvoiceDetailDTO)(Function(x) x.NominalCode).BrowseObject = NominalCodesBrowse
            .Item(Of PLInvoiceDetailDTO)(Function(x) x.VATCode).BrowseObject = VATCodesBrowse
        End With
        Return metaData
    End Function
End Class
