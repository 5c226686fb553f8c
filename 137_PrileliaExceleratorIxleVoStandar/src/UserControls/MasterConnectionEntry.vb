' Hands the control's buttons off to delegates supplied by the caller. OK and Exit clicks go
' through DoOK and DoExit, which throw if OKHandler or ExitHandler is unset, so the host must
' assign both before the user can click. The test button calls the overridable TestConnection, and
' BindToSageConnection passes connection details on to the ConnectionDetails member.
Imports System.ComponentModel
Imports Prilelia.IxleVo.Common.SageConfiguration

Namespace UserControls
Public Class MasterConnectionEntry
    Public Property ShowConnection As Boolean

    Friend Property LayoutChanged As System.Action

    Public Property ExitHandler As Action

    Public Property OKHandler As Action

    Public Property CtlEnabled() As Boolean
        Get
            Return Me.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.Enabled = value
        End Set
    End Property

    <BrowsableAttribute(True)> _
    Public Property CtlBackColor As Integer
        Get
            ' Exposes BackColor as an OLE colour integer, converting in both directions with
            ' ColorTranslator.
            Return ColorTranslator.ToOle(Me.BackColor)
        End Get
        Set(ByVal value As Integer)
            Me.BackColor = ColorTranslator.FromOle(value)
        End Set
    End Property

    Private Sub UserControl_Terminate()

    End Sub

    Protected Overridable Sub CmdTestClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTest.Click
        TestConnection()
    End Sub

    ''' <summary>
    ''' The base version always returns False, and CmdTestClick discards the result; subclasses
    ''' supply the real test.
    ''' </summary>
    Protected Overridable Function TestConnection() As Boolean

        Return False
    End Function

    Private Sub CmdOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        DoOK()
    End Sub

    Protected Overridable Sub DoOK()
        ' Raises an error instead of silently ignoring the click when no handler has been
        ' assigned.
        If OKHandler Is Nothing Then Throw New Exception("OKHandler not set")
        OKHandler.Invoke()

    End Sub

    Protected Overridable Sub CmbExitClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        DoExit()
    End Sub

    Protected Overridable Sub DoExit()
        If ExitHandler Is Nothing Then Throw New Exception("ExitHandler not set")
        ExitHandler.Invoke()

    End Sub

    Dim _dataChanged As Boolean
    Public Property DataChanged As Boolean
        Get
            Return _dataChanged
        End Get
        Set(value As Boolean)
            _dataChanged = value
        End Set
    End Property

    Private Sub PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
    End Sub

    Public Sub BindToSageConnection(connDetails As DBConnectionDetails)
        ' Passes the details unchanged to the ConnectionDetails member's own BindToSageConnection.
        ConnectionDetails.BindToSageConnection(connDetails)
    End Sub
End Class
End Namespace
