' WPF control hosted in a Windows Forms form; its button handler maps its handle back to the
' hosting WinForms control and closes that control's form.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interop
Imports System.Windows.Media

Namespace Prilelia.Excelerator.[Shared].UserControls
Public Class RemoveUnusedRangesControl

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Dim interopHwndSource As HwndSource = CType(PresentationSource.FromVisual(CType(sender, Media.Visual)), HwndSource)
        Dim wfCtl As System.Windows.Forms.Control = System.Windows.Forms.Control.FromChildHandle(interopHwndSource.Handle)
        Dim frmParent As System.Windows.Forms.Form = wfCtl.FindForm()

        frmParent.Close()
    End Sub
End Class
End Namespace
