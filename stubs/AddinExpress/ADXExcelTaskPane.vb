' Stand-in for Add-in Express (AddinExpress.XL): an Excel task pane, a form the add-in fills with
' its controls. Show raises ADXBeforeTaskPaneShow, whose handler may keep the pane hidden by
' setting Visible to False, then ADXAfterTaskPaneShow; Hide and the pane's close button raise
' ADXAfterTaskPaneHide (the close button also ADXCloseButtonClick) and only hide the pane.
Imports System.Drawing
Imports System.Windows.Forms

Namespace AddinExpress.XL

    Public Class ADXBeforeTaskPaneShowEventArgs
        Inherits EventArgs
    End Class

    Public Class ADXAfterTaskPaneShowEventArgs
        Inherits EventArgs
    End Class

    Public Class ADXAfterTaskPaneHideEventArgs
        Inherits EventArgs
    End Class

    Public Class ADXCloseButtonClickEventArgs
        Inherits EventArgs

        Public Property CloseForm As Boolean
    End Class

    Partial Public Class ADXExcelTaskPane
        Inherits Form

        Private _showing As Boolean
        Private _keepHidden As Boolean

        Public Event ADXBeforeTaskPaneShow(sender As Object, e As ADXBeforeTaskPaneShowEventArgs)
        Public Event ADXAfterTaskPaneShow(sender As Object, e As ADXAfterTaskPaneShowEventArgs)
        Public Event ADXAfterTaskPaneHide(sender As Object, e As ADXAfterTaskPaneHideEventArgs)
        Public Event ADXCloseButtonClick(sender As Object, e As ADXCloseButtonClickEventArgs)

        Public Sub New()
            StartPosition = FormStartPosition.Manual
            ShowInTaskbar = False
            FormBorderStyle = FormBorderStyle.SizableToolWindow
        End Sub

        Public Shadows Sub Show()
            _showing = True : _keepHidden = False
            RaiseEvent ADXBeforeTaskPaneShow(Me, New ADXBeforeTaskPaneShowEventArgs())
            _showing = False
            If _keepHidden Then Return
            Dim area = Screen.PrimaryScreen.WorkingArea
            Location = New Point(area.Right - Width, area.Top)
            MyBase.Show()
            RaiseEvent ADXAfterTaskPaneShow(Me, New ADXAfterTaskPaneShowEventArgs())
        End Sub

        Public Shadows Sub Hide()
            If Not Visible Then Return
            MyBase.Hide()
            RaiseEvent ADXAfterTaskPaneHide(Me, New ADXAfterTaskPaneHideEventArgs())
        End Sub

        ''' <summary>While ADXBeforeTaskPaneShow runs, Visible only records whether the pane is to
        ''' be shown.</summary>
        Protected Overrides Sub SetVisibleCore(value As Boolean)
            If _showing Then
                _keepHidden = Not value
                Return
            End If
            MyBase.SetVisibleCore(value)
        End Sub

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            If e.CloseReason = CloseReason.UserClosing Then
                e.Cancel = True
                RaiseEvent ADXCloseButtonClick(Me, New ADXCloseButtonClickEventArgs())
                Hide()
            End If
            MyBase.OnFormClosing(e)
        End Sub
    End Class
End Namespace
