Imports Prilelia.Excelerator.Sage200.Browses.BaseBrowses
Imports Prilelia.Excelerator.Sage200.Types.Browse
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.SalesOrder.Browses

    ''' <summary>
    ''' The quotation print layouts, which the quotation module's print offers.
    ''' </summary>
    Public Class SalesQuoteDocumentLayoutBrowse
        Inherits DocumentLayoutBaseBrowse

        ''' <summary>
        ''' Both the document type and the class name (through NameOf) go to the base. Renaming the
        ''' class changes that string.
        ''' </summary>
        Public Sub New(browseServiceParams As IBrowseServiceParams)
            MyBase.New(browseServiceParams, DocumentTypeEnum.SalesQuotations, NameOf(SalesQuoteDocumentLayoutBrowse))
        End Sub

        ''' <summary>
        ''' Only the caption text differs between the two layout browses.
        ''' </summary>
        Protected Overrides ReadOnly Property FormCaption As String
            Get
                Return "Sales Quotations Layouts"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The return print layouts, which the return module's print offers.
    ''' </summary>
    Public Class SalesReturnDocumentLayoutBrowse
        Inherits DocumentLayoutBaseBrowse

        ''' <summary>
        ''' The same base call as the quotation browse, with the returns document type and this
        ''' class's name.
        ''' </summary>
        Public Sub New(browseServiceParams As IBrowseServiceParams)
            MyBase.New(browseServiceParams, DocumentTypeEnum.SalesReturns, NameOf(SalesReturnDocumentLayoutBrowse))
        End Sub

        ''' <summary>
        ''' Only the caption text differs between the two layout browses.
        ''' </summary>
        Protected Overrides ReadOnly Property FormCaption As String
            Get
                Return "Sales Returns Layouts"
            End Get
        End Property
    End Class

End Namespace
