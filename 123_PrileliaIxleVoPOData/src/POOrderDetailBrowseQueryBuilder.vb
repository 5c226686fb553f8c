' Builds the purchase order line browse query. The inherited Build joins header to detail, and
' this class replaces the column list and adds two optional filters after the inherited line-type
' and supplier conditions. Set LimitToOutstanding and LimitToPO before calling BuildQuery, because
' they are read only while the query is built.
Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Types.Enums
Imports Prilelia.API.Framework.QueryBuilder.Enums


Public Class POOrderDetailBrowseQueryBuilder
    Inherits POOrderQueryBuilder

    Public Property LimitToOutstanding As Boolean
    ''' <summary>
    ''' Limit to PO Header (url withOrderNumber)
    ''' </summary>
    Public Property LimitToPO As String

    Protected Overrides Sub AddSelections()
        MyBase.AddSelections()

        SelectOutstanding()
        SelectPO()
    End Sub

    Protected Overridable Sub SelectOutstanding()

        ' Outstanding means ordered minus received is above zero: 10 ordered and 4 received gives
        ' 6 and the line is kept, while 10 received gives 0 and the line is dropped.
        If Me.LimitToOutstanding Then
            Me.AddWhere(OutstandingQty, Comparison.GreaterThan, 0.00)
        End If

    End Sub

    Protected Overridable Sub SelectPO()

        If Not String.IsNullOrWhiteSpace(Me.LimitToPO) Then
            Me.AddWhere(Me.POHead & ".order_no", Comparison.Equals, Me.LimitToPO)
        End If

    End Sub


    Private ReadOnly Property OutstandingQty As String
        Get
            Return String.Format("{0}.qty_ordered-{0}.qty_received", Me.PODet)
        End Get
    End Property

    ''' <summary>
    ''' Overrides the base column choice, so the inherited Columns property has no effect here; the
    ''' outstanding quantity uses the same expression as the filter.
    ''' </summary>
    Protected Overrides Sub AddColumns()

        Dim columnListSql As String = "t1.order_no , t1.supplier, t2.order_line_no, t2.warehouse, t2.product, t2.description, t2.tran_order_qty, " & _
                          "outstandingQty=convert(char(10),t2.qty_ordered-t2.qty_received),t2.long_description"

        Dim cols = New List(Of String)
        cols.Add(POHead & ".order_no")
        cols.Add(POHead & ".supplier")
        cols.Add(PODet & ".order_line_no")
        cols.Add(PODet & ".warehouse")
        cols.Add(PODet & ".product")
        cols.Add(PODet & ".description")
        cols.Add(PODet & ".tran_order_qty")
        cols.Add(OutstandingQty + " as outstandingQty")
        cols.Add(PODet & ".long_description")

        Me.SelectColumns(cols)

    End Sub


End Class
