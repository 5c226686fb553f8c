Imports System.Threading.Tasks
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Excelerator.Sage200.Browses.Order
Imports Prilelia.Excelerator.Types.Browse
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail

Namespace Prilelia.Excelerator.Sage200.SalesOrder.Browses

    ''' <summary>
    ''' The lines of one sales order, quotation or return, to pick those to delete.
    ''' </summary>
    Public Class SalesOrderDetailsBrowse(Of TDetail As SalesOrderItemDTO)
        Inherits OrderDetailsBrowse(Of TDetail)

        ''' <summary>
        ''' The order passed here is the one whose lines GetSourceData reads later.
        ''' </summary>
        Public Sub New(newBrowseParams As INewBrowseParams, order As OrderDTO)
            MyBase.New(newBrowseParams, order)
        End Sub

        ''' <summary>
        ''' Returning True starts the browse in multi-select, so several lines can be picked at
        ''' once.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultMultiSelection As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property RemoveOnSelected As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property GetSourceData As Func(Of BrowseGetDataArgs, Task(Of List(Of Object)))
            Get
                ' The args are ignored, and the lines are read from Order.Children each time data
                ' is requested. Task.Run only wraps that in-memory list in the Task this
                ' property's signature requires.
                Return Function(args) Task.Run(Function() Order.Children.Cast(Of Object)().ToList())
            End Get
        End Property
    End Class

End Namespace
