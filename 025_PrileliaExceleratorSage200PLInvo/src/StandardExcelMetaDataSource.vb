' Builds the Excel field metadata for purchase invoices by starting from the shared ledger
' metadata and then adjusting it. Supplier fields get supplier lookups and flag fields get the
' yes/no browse. One field appears only on newer Sage versions, and a company column is added for
' both header and detail. SupplierBrowse is a settable property that GetMetaData does not read.
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Sage200.Finance
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Sage200.Types.Interfaces

Namespace Prilelia.Excelerator.Sage200.PLInvoice
Partial Public Class StandardExcelMetaDataSource
    Inherits LedgerExcelMetadataSource(Of PLInvoiceDTO, PLInvoiceDetailDTO)
    Implements IExcelMetaDataSource

    Private _SupplierBrowse As IBrowse

#Region " Public Methods "

    Public Function GetMetaData() As Excelerator.MetaData.ExcelBasicMetaData Implements IExcelMetaDataSource.GetMetaData

        Dim md As ExcelBasicMetaData = LedgerGetMetaData()

        With md.MetaDataFields

            .Add(Function(x As PLInvoiceDTO) x.RequireAuthorisation, HeadDetailInd.Header, TradingHeader).BrowseObject = YesNoBrowse


            ' CreateSupplierBrowse is called once for each supplier field rather than sharing one
            ' result; Item changes fields the ledger metadata already has.
            .Item(Function(x As PLInvoiceDTO) x.AccountReference).BrowseObject = CreateSupplierBrowse()
            .Item(Function(x As PLInvoiceDTO) x.Name).BrowseObject = CreateSupplierBrowse()
            .Item(Function(x As PLInvoiceDTO) x.ShortName).BrowseObject = CreateSupplierBrowse()
            ' PostCode is newly added with Add, unlike the three supplier fields above.
            .Add(Function(x As PLInvoiceDTO) x.PostCode, HeadDetailInd.Header, TradingHeader).BrowseObject = CreateSupplierBrowse()

            ' The VAT adjustment flag is offered only when the reported Sage version is above 17,
            ' so it is absent on 17 or lower. DirectCast throws InvalidCastException if
            ' LedgerInvoiceAPI does not implement IAPISageVersionProvider.
            If DirectCast(LedgerInvoiceAPI, IAPISageVersionProvider).GetSageVersion > 17 Then
                .Add(Function(x As PLInvoiceDTO) x.IsVATAdjustmentDocumentExpected, HeadDetailInd.Header, TradingHeader).BrowseObject = YesNoBrowse
            End If

            ' Only the heading of the existing unit cost field changes.
            .Item(Function(x As PLInvoiceDetailDTO) x.ProjectAccountingDTO.UnitCost).RangeHeading = "Cost Rate"

            .Add(Function(x As PLInvoiceDetailDTO) x.ProjectAccountingDTO.ValueToBill, HeadDetailInd.Detail, ProjectAnalysisDetails, "Value To Bill")

            ' Account currency is shown in the sheet but marked display-only.
            .Add(Function(x As PLInvoiceDTO) x.AccountCurrency, HeadDetailInd.Header, TradingHeader).SpecialProperties = ExcelSpecialProperties.DisplayOnly

        End With


        ' HeadDetailInd.Both with no section places the company column in both header and detail
        ' rows.
        With md.MetaDataFields.Add(Function(x As PLInvoiceBaseDTO) x.Company, HeadDetailInd.Both, Nothing, "Sage Company")
            .BrowseColumn = "sage_company"
            .AddDownloadOnly = False
        End With

        Return md

    End Function

    ''' <summary>
    ''' The browse to get the suppliers from
    ''' </summary>
    Public Property SupplierBrowse() As IBrowse
        Get
            Return _SupplierBrowse
        End Get
        Set(ByVal value As IBrowse)
            _SupplierBrowse = value
        End Set
    End Property

#End Region

End Class
End Namespace
