' Code-behind for a WPF control hosted inside a Windows Forms form; its button handler closes that
' hosting form.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms.Integration
Imports System.Windows.Interop
Imports System.Windows.Media
Imports Prilelia.Excelerator.UI.DataObjects
Imports Prilelia.Wpf
Imports C1.WPF.DataGrid
Imports System.Windows.Forms
Namespace Prilelia.Excelerator.[Shared].UserControls
Public Class DiscontinuedRangesFound

    Public Property RangesToDelete As List(Of String)
  
    ''' <summary>
    ''' The button's HwndSource handle belongs to the interop host, so Control.FromChildHandle maps
    ''' it to the WinForms control holding it, and FindForm climbs to the form that gets closed.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Dim interopHwndSource As HwndSource = CType(PresentationSource.FromVisual(CType(sender, Media.Visual)), HwndSource)
        Dim wfCtl As System.Windows.Forms.Control = System.Windows.Forms.Control.FromChildHandle(interopHwndSource.Handle)
        Dim frmParent As System.Windows.Forms.Form = wfCtl.FindForm()

        frmParent.Close()

    End Sub
End Class

End Namespace
