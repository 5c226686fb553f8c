' Code-behind for a WPF form that edits a stock bin bound to its main grid. Both buttons go
' through one exit path: an optional check may veto the exit, then the close callback runs and the
' hosting Windows Forms form is closed.
Imports System.Windows
Imports System.Windows.Controls
Imports Prilelia.Excelerator.IxleVo.Distribution
Imports Prilelia.Excelerator.Shared.Forms

Public Class StockBinCreation

    Public Delegate Function BeforeExitDelegate(ByVal isOk As Boolean) As Boolean
    Public Delegate Sub ExitHandler(ByVal isOk As Boolean)

    Public Property BeforeExitHandler As BeforeExitDelegate
    Public Property CloseHandler As ExitHandler

    Private _currentItem As IItemSource

    Private _stockBin As Prilelia.IxleVo.Distribution.Types.DTO.StockBinDTO

    ''' <summary>
    ''' Reads and writes the grid's DataContext directly, so setting this property rebinds every
    ''' control inside the grid.
    ''' </summary>
    Public Property StockBin As Prilelia.IxleVo.Distribution.Types.DTO.StockBinDTO
        Get
            Return CType(grdMain.DataContext, Prilelia.IxleVo.Distribution.Types.DTO.StockBinDTO)
        End Get
        Set(value As Prilelia.IxleVo.Distribution.Types.DTO.StockBinDTO)
            grdMain.DataContext = value
        End Set
    End Property

    Private Sub OnExit(sender As Object, e As EventArgs) Handles btnExit.Click, btnOk.Click
        ' Only the button named btnOk counts as confirmation, and btnExit gives False.
        Dim isOk As Boolean = (CType(sender, Button).Name = "btnOk")

        ' With no check assigned the form always closes, and a check that returns False keeps it
        ' open.
        If BeforeExitHandler Is Nothing OrElse BeforeExitHandler.Invoke(isOk) Then
            Me.CloseForm(sender, isOk)
        End If
    End Sub

    Private Sub CloseForm(ByVal sender As Object, isOk As Boolean)

        ' There is no null test, so CloseHandler must be set before either button can be clicked.
        CloseHandler.Invoke(isOk)

        ' Goes from the clicked button's HWND source to the Windows Forms control that hosts it,
        ' and from there to its owning form.
        Dim f = System.Windows.Forms.Control.FromChildHandle(DirectCast(PresentationSource.FromVisual(DirectCast(sender, System.Windows.Media.Visual)), System.Windows.Interop.HwndSource).Handle).FindForm
        f.Close()


        'Extra bit of validation required for Status combobox - when tabbing in the combobox is left selected on the tabbed to value which isn't we are passing the sku value on the grid to the dialogue.
        If Not String.IsNullOrWhiteSpace(comboStatus.Text) Then
            ' This runs after CloseHandler, so the callback sees Status before it is trimmed. Text
            ' "AB" gives "A", and single-character text leaves Status unchanged.
            If Len(comboStatus.Text) > 1 Then
                StockBin.Status = Mid(comboStatus.Text, 1, 1)
            End If
        End If
    End Sub
End Class
