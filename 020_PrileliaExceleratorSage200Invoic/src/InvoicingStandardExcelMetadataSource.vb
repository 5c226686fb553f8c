' Adapts the shared sales order Excel metadata for invoices. GetMetaData takes the base field list
' and adds invoice status and document type ranges. It also relabels the number, date and status
' ranges with invoice wording. The payment hook is overridden to add invoice payment ranges, and
' the delivery, sales order, despatch note and picking list hooks are overridden with empty bodies
' so they add nothing.
Imports Prilelia.Excelerator.MetaData
Imports System.Linq.Expressions
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Excelerator.Attributes
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Sage200.Finance.Types


Namespace Prilelia.Excelerator.Sage200.Invoicing
    Partial Public Class InvoicingStandardExcelMetadataSource
        Inherits Finance.SOP.StandardExcelMetadataSource(Of InvoiceBaseDTO, Header.InvoiceDTO, Detail.InvoiceItemDTO)
        Implements Interfaces.IExcelMetaDataSource

        Public Property SOPInvoiceAPI As ISOPInvoicesAPI
        Public Property DocumentTypesBrowse As IBrowse
        Protected Overrides Property HeaderDescriptionPreFix As String = "Invoice"
        Protected Overrides ReadOnly Property ShowConfirmation As Boolean = False
        Protected Overrides ReadOnly Property ShowFulfilment As Boolean = False

        Public Overrides Function GetMetaData() As ExcelBasicMetaData

            ' The base list is built first so the later Item lookups for DocumentNo and
            ' DocumentDate find fields that already exist.
            Dim metaData = MyBase.GetMetaData

            ' We do not want document type and document number to be affected by spreadsheet mappings so let's empty out the arrays.
            metaData.TypeNameMap.Clear()

            With metaData.MetaDataFields
                ' Status is added here so the Item lookup further down can relabel it.
                .Add(Function(x As Header.InvoiceDTO) x.Status, HeadDetailInd.Header, OrderHeader)

                ' Document type gets one fixed browse instance, while the invoice number below
                ' uses a delegate that is called when a browse is needed.
                .Add(Function(x As Header.InvoiceDTO) x.DocumentType, HeadDetailInd.Header, OrderHeader).BrowseObject = New Browses.DocumentTypesBrowse

                With .Item(Function(s As Header.InvoiceDTO) s.DocumentNo)
                    .BrowseObjectFunc = AddressOf CreateInvoiceBrowse
                    .RangeHeading = "Inv. No."
                    .Description = "Invoice Number"
                End With
                ' Marks the invoice number as the unique order reference field.
                .Item(Function(s As Header.InvoiceDTO) s.DocumentNo).SpecialProperties = Excelerator.MetaData.ExcelSpecialProperties.UniqueOrderReference

                With .Item(Function(s As Header.InvoiceDTO) s.DocumentDate)
                    .RangeHeading = "Inv. Date"
                    .Description = "Invoice Date"
                End With

                With .Item(Function(s As Header.InvoiceDTO) s.Status)
                    .RangeHeading = "Inv. status"
                    .Description = "Invoice Status"
                End With

            End With

            Return metaData
        End Function

        Protected Overrides Sub AddPaymentsRanges(ByVal metaData As ExcelBasicMetaData)
            With metaData.MetaDataFields
                ' Payment ranges are bound to the invoice header under the SalesOrderPayments
                ' grouping, with invoice wording in the labels.
                .Add(Function(x As Header.InvoiceDTO) x.RecordPaymentWithOrder, Me._header, Me.SalesOrderPayments, "", "Record Pay. With Invoice")

                .Add(Function(x As Header.InvoiceDTO) x.FullPayment, Me._header, Me.SalesOrderPayments, "Full Payment")

                .Add(Function(x As Header.InvoiceDTO) x.Payment, Me._header, Me.SalesOrderPayments, "Payment")

                .Add(Function(x As Header.InvoiceDTO) x.PaymentReference, Me._header, Me.SalesOrderPayments, "Payment Reference")

                ' A new payment methods browse is created on each call, built from the current
                ' OrderAPI.
                .Add(Function(x As Header.InvoiceDTO) x.PaymentMethod, Me._header, Me.SalesOrderPayments, "Payment Method").BrowseObjectFunc = Function() New Finance.Browses.PaymentMethodsBrowse(Me.OrderAPI)

            End With
        End Sub

        ''' <summary>
        ''' This override is left empty so that invoices get no header delivery date ranges.
        ''' </summary>
        Protected Overrides Sub AddDeliveryDates(ByVal metaData As ExcelBasicMetaData)
            ' Do Nothing
        End Sub

        ''' <summary>
        ''' The empty overrides from here on add no sales order, detail delivery, despatch note or
        ''' picking list ranges to invoice metadata.
        ''' </summary>
        Protected Overrides Sub AddSalesOrderRanges(ByVal excelBasicMetaDataList As ExcelBasicMetaDataList)

        End Sub

        Protected Overrides Sub AddDetailDeliveryDates(ByVal metadataList As ExcelBasicMetaDataList)

        End Sub

        Protected Overrides Sub AddDespatchNoteRanges(ByVal ExcelBasicMetaDataList As ExcelBasicMetaDataList)

        End Sub

        Protected Overrides Sub AddPickingListRanges(ByVal ExcelBasicMetaDataList As ExcelBasicMetaDataList)

        End Sub
    End Class
End Namespace
