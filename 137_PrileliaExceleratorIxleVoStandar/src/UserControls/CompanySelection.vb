' Base user control for choosing a company connection. Its Test, OK and Exit buttons do no work of
' their own; they invoke delegates the host assigns to TestConnectionHandler, OKHandler and
' ExitHandler. Each click handler is Protected Overridable, so a derived control can run its own
' checks first and then call the base to reach the delegate. A click with no delegate assigned
' throws an Exception rather than doing nothing. CtlEnabled and CtlBackColor pass through to
' Enabled and BackColor, the latter as an OLE colour integer.
Imports System.Collections.Generic
Imports System.ComponentModel

Namespace UserControls
''' -----------------------------------------------------------------------------
''' <summary>
''' 	Base class for the company connection configuration usercontrol
''' </summary>
''' -----------------------------------------------------------------------------
Public Class CompanySelection

#Region " Private Properties "

    ''' <summary>
    ''' ExitHandler action
    ''' </summary>
    Private _ExitHandler As Action
    ''' <summary>
    ''' OKHandler action
    ''' </summary>
    Private _OKHandler As Action
    ''' <summary>
    ''' TestConnectionHandler action
    ''' </summary>
    Private _TestConnectionHandler As Func(Of Boolean)

    ''' <summary>
    ''' Stays Nothing until CompanyList is first read, which creates it.
    ''' </summary>
    Private _companyList As Dictionary(Of String, String)

#End Region


#Region " Public Properties "
    ''' <summary>
    ''' ExitHandler
    ''' </summary>
    Public Property ExitHandler() As Action
        Get
            Return _ExitHandler
        End Get
        Set(ByVal value As Action)
            _ExitHandler = value
        End Set
    End Property

    ''' <summary>
    ''' OKHandler
    ''' </summary>
    Public Property OKHandler() As Action
        Get
            Return _OKHandler
        End Get
        Set(ByVal value As Action)
            _OKHandler = value
        End Set
    End Property

    ''' <summary>
    ''' TestConnectionHandler
    ''' </summary>
    Public Property TestConnectionHandler() As Func(Of Boolean)
        Get
            Return _TestConnectionHandler
        End Get
        Set(ByVal value As Func(Of Boolean))
            _TestConnectionHandler = value
        End Set
    End Property

    ''' <summary>
    ''' Browsable(True) shows it in the property grid. Reads and writes go straight to the control's
    ''' own Enabled.
    ''' </summary>
    <Browsable(True)> _
    Public Property CtlEnabled() As Boolean
        Get
            Return Me.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.Enabled = value
        End Set
    End Property

    <Browsable(True)> _
    Public Property CtlBackColor() As Integer
        Get
            ' ToOle gives a BGR-ordered integer, so pure red (R 255, G 0, B 0) reads as 255 and
            ' pure green as 65280. System colours, such as a default control background, come back
            ' as OLE system colour codes rather than RGB.
            Return ColorTranslator.ToOle(Me.BackColor)
        End Get
        Set(ByVal value As Integer)
            ' FromOle reverses the mapping, so writing 255 sets the background to red.
            Me.BackColor = ColorTranslator.FromOle(value)
        End Set
    End Property

#End Region


#Region " Methods "
	Private Sub UserControl_Terminate()
	End Sub

    Protected Overridable Sub CmdTestClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMasterTest.Click
        Call TestConnection()
    End Sub

    Private Sub TestConnection()
        ' Failing loudly means a host that never assigned the handler finds out on the first
        ' click.
        If TestConnectionHandler Is Nothing Then
            Throw New Exception("No TestConnectionHandler set")
        End If
        ' The Boolean the delegate returns is not used on this path.
        TestConnectionHandler.Invoke()
    End Sub

    Protected Overridable Sub CmdOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMasterOK.Click
		' Same guard as the test path. OKHandler must be assigned before the OK button is clicked.
		If OKHandler Is Nothing Then
			Throw New Exception("OKHandler not set")
		End If
        OKHandler.Invoke()
    End Sub

    Protected Overridable Sub CmbExitClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMasterExit.Click
		' Same guard as the test path. ExitHandler must be assigned before the Exit button is
		' clicked.
		If ExitHandler Is Nothing Then
			Throw New Exception("ExitHandler not set")
		End If
        ExitHandler.Invoke()
    End Sub

    Public ReadOnly Property CompanyList() As Dictionary(Of String, String)
        Get
            ' Lazy creation, so callers always get a dictionary back and can add entries without a
            ' null check.
            If _companyList Is Nothing Then
                _companyList = New Dictionary(Of String, String)
            End If
            Return _companyList
        End Get
    End Property

#End Region

    Private Sub PropertyChanged(ByVal sender As Object, ByVal e As ComponentModel.PropertyChangedEventArgs)

    End Sub

    Private Sub C1CmbCompanyTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub CmbMasterExitClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Same guard-and-invoke steps as CmbExitClick.
        If ExitHandler Is Nothing Then
            Throw New Exception("ExitHandler not set")
        End If
        ExitHandler.Invoke()
    End Sub
End Class

End Namespace
