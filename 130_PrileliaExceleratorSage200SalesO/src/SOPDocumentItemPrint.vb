Imports System.Linq.Expressions
Imports Prilelia.Excelerator.Sage200.Finance.Printing
Imports Prilelia.Excelerator.Sage200.Finance.SOP
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Types.SalesOrder

Namespace Prilelia.Excelerator.Sage200.SalesOrder

    ''' <summary>
    ''' Prints the sales orders, quotations or returns on the sheet by document number, with the
    ''' layout picked (or the module's default layout).
    ''' </summary>
    Public Class SOPDocumentItemPrint(Of TOrder As SalesOrderDTOBase)
        Inherits SOPPrintItems(Of TOrder)

        ''' <summary>
        ''' This layout is used when the user picks none. It is set once from the module bindings.
        ''' </summary>
        Private ReadOnly _defaultLayout As String
        Private ReadOnly _caption As String

        ''' <summary>
        ''' The bindings pass the business API cast to ISOPAPIBase, so that cast must hold for every
        ''' module using this class.
        ''' </summary>
        Public Sub New(layoutItemPrintParams As IDocumentLayoutItemPrintParams, salesOrderAPI As ISOPAPIBase, defaultLayout As String, caption As String)
            MyBase.New(layoutItemPrintParams, salesOrderAPI)
            _defaultLayout = defaultLayout
            _caption = caption
        End Sub

        Protected Overrides ReadOnly Property DefaultLayout As String
            Get
                Return _defaultLayout
            End Get
        End Property

        ''' <summary>
        ''' The range is given as an expression so the base class can read which member it selects.
        ''' Documents on the sheet are matched and printed by their DocumentNo.
        ''' </summary>
        Protected Overrides ReadOnly Property PrimaryRange As Expression(Of Func(Of TOrder, Object))
            Get
                Return Function(x) x.DocumentNo
            End Get
        End Property

        ''' <summary>
        ''' This caption names the documents in the print list's selection caption, e.g.
        ''' "Quotation".
        ''' </summary>
        Protected Overrides ReadOnly Property BrowseSelectionCaption As String
            Get
                Return _caption
            End Get
        End Property
    End Class

End Namespace
