' Shows a purchase order's items in a grid with one text column per chosen property, lets the user
' tick rows, and on OK passes the ticked row numbers and the order to a handler supplied by the
' caller. The caller must set DefaultBindProperties and GridBoundType before calling
' SetDisplayBindings. That call first appends any missing primitive and string properties of the
' type, then builds the columns. OK clears the ticks and reloads the grid only when the handler
' returns True. The other button closes the Windows Forms form that hosts the control.
Imports C1.WPF.DataGrid
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Controls.Primitives
Imports Prilelia.Wpf.Controls.FloatingTileView
Imports System.Windows.Forms.Integration
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Forms

Namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Controls
Partial Public Class DeletePurchaseOrderItemsControl
    Private _DefaultBindProperties As List(Of String)
    Private _GridBoundType As Type
    Dim _OkReturnHandler As OKHandler
    Private _isOk As Boolean
    ''' <summary>
    ''' Holds 1-based row numbers (grid row index plus one) of the rows whose checkbox is ticked.
    ''' </summary>
    Private _selectedIndex As New List(Of Integer)

    Public Property ItemSource As PurchaseOrderDTO
        Get
            Return DataContext
        End Get
        Set(value As PurchaseOrderDTO)
            DataContext = value
        End Set
    End Property

    Public Property DefaultBindProperties As List(Of String)
        Get
            Return _DefaultBindProperties
        End Get
        Set(value As List(Of String))
            _DefaultBindProperties = value
        End Set
    End Property

    Public Property GridBoundType As Type
        Get
            Return _GridBoundType
        End Get
        Set(value As Type)
            _GridBoundType = value
        End Set
    End Property

    Public Property OkReturnHandler As OKHandler
        Get
            Return _OkReturnHandler
        End Get
        Set(value As OKHandler)
            _OkReturnHandler = value
        End Set
    End Property

    Public ReadOnly Property IsOk() As Boolean
        Get
            Return _isOK
        End Get
    End Property

    Private Sub SetDisplayProperties()
        With grdItems
            ' Each call adds a full set of columns to the grid, so this relies on being run once
            ' per control.
            For Each propName In DefaultBindProperties
                Dim dataGridTextColumn As New C1.WPF.DataGrid.DataGridTextColumn With {
                    .Binding = New System.Windows.Data.Binding(propName),
                    .SortMemberPath = propName,
                    .FilterMemberPath = propName,
                    .Header = propName
                }

                .Columns.Add(dataGridTextColumn)
            Next
        End With
    End Sub

    Public Sub SetDisplayBindings()
        MergeColumns()
        SetDisplayProperties()
    End Sub

    ''' <summary>
    ''' Merges all the columns found within the Grid Type Into the Final Displayed columns
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MergeColumns()
        ' GetProperties returns only public properties. Names are appended to the caller's own
        ' list instance, so that list grows as well.
        Dim props = GridBoundType.GetProperties()
        For Each prop In props
            If DefaultBindProperties.Contains(prop.Name) = True Then
                Continue For
            End If

            ' For example, Integer or Boolean properties are added, but Decimal, DateTime and
            ' object-typed properties are skipped because they are not primitive.
            If prop.PropertyType.IsPrimitive OrElse prop.PropertyType Is GetType(String) Then
                DefaultBindProperties.Add(prop.Name)
            End If
        Next

    End Sub

    Private Sub OnExit(sender As Object, e As EventArgs) Handles btnOk.Click, btnCancel.Click
        ' Which button raised the click is decided by its Name, not by the Handles clause.
        _isOk = CType(sender, System.Windows.Controls.Button).Name = "btnOk"

        If _isOk Then
            ' Return the item back to the calling object
            If OkReturnHandler(_selectedIndex, ItemSource) Then
                _selectedIndex.Clear()

                grdItems.Reload(True)
            End If
        Else
            ' The control is hosted through an ElementHost, so the sender's window handle is used
            ' to walk up to the owning Windows Forms form.
            Dim src As HwndSource = DirectCast(PresentationSource.FromVisual(sender), HwndSource)
            Dim hWnd As IntPtr = src.Handle
            Dim myForm As Form = Form.FromChildHandle(hWnd).FindForm()

            myForm.Close()
        End If
    End Sub

    ''' <summary>
    ''' Triggers when the cbksleected Control in the Grid is checked
    ''' </summary>
    ''' <param name="sender">The CheckBox Cbks Selected</param>
    Private Sub OnCheckedChanged(sender As Object, e As RoutedEventArgs)
        ' The checkbox's parent cell presenter gives the row, so the first grid row (index 0) is
        ' stored as 1.
        Dim rowIndex = CType(CType(sender, System.Windows.Controls.CheckBox).Parent, DataGridCellPresenter).Cell.Row.Index + 1
        ' Add the item to the Collection if it was checked if unselected by the cbks sleected control remove it

        If CType(sender, System.Windows.Controls.CheckBox).IsChecked.GetValueOrDefault = True Then
            _selectedIndex.Add(rowIndex)
        Else
            _selectedIndex.Remove(rowIndex)
        End If
    End Sub
End Class
End Namespace
