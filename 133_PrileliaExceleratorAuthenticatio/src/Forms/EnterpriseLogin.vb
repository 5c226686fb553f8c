' Shows a borderless login dialog and reports the outcome to a caller-supplied ResultHandler.
' ShowLogin stores the handler, sets up ctlLogin and blocks in ShowDialog. OK, Cancel and the
' close panel all end in OkClick, which passes user and password through StringEncrypt, invokes
' the handler and closes the form. Dragging by the title and the custom painting are delegated to
' CustomDraw.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Drawing
Imports Prilelia.Excelerator.Authentication.Interfaces
Imports Prilelia.IP.Types

Namespace Forms
Public Class EnterpriseLogin
#Region " Fields "
  ''' <summary>
  ''' Set only by ShowLogin; OkClick invokes it, so it must be set before either button can be
  ''' clicked.
  ''' </summary>
  Private _returnHandler As ResultHandler
  ''' <summary>
  ''' Becomes True after the first custom fill, so later Paint events skip redrawing.
  ''' </summary>
  Private _isDone As Boolean
#End Region

  #Region " Form Events "
  Private Sub OkClick(sender As Object, e As EventArgs) Handles cmdOK.Click, cmdCancel.Click
    Try
      Dim crypt = New clsAES With {.Key = "YOUR_AES_KEY"}
      Dim user = crypt.StringEncrypt(ctlLogin.User)
      Dim password = crypt.StringEncrypt(ctlLogin.Password)

      ' The first argument is True only when the sender is cmdCancel; the handler runs before
      ' Close, so ShowDialog in ShowLogin returns only after it.
      _returnHandler.Invoke(CType(sender, Button).Name = "cmdCancel", user, password, ctlLogin.Company)
      Me.Close()
    Catch ex As Exception
      Throw
    End Try
  End Sub

  #Region " Controls "
  Public Sub ShowLogin(ByVal useWindowsAuthentication As Boolean, ByVal userName As String,
                       ByVal companies As IEnumerable(Of PrileliaCompanyInterface), ByVal displayMember As String,
                       ByVal resultHandler As ResultHandler)
    _returnHandler = resultHandler
    ' With Windows authentication the user name is the supplied userName and cannot be edited.
    ctlLogin.UserNameReadOnly = useWindowsAuthentication
    ctlLogin.InitialiseControl(userName, String.Empty, companies, displayMember)
    Me.ShowDialog()
  End Sub
  #End Region

  #Region " Group Close Events "
  Private Sub GrpCloseClick(sender As Object, e As EventArgs) _
    Handles picClose.Click, Panel3.Click
    ' Routes through OkClick as a cancel, so the handler is still called with True.
    cmdCancel.PerformClick()
  End Sub

  Private Sub GrpCloseMouseEnter(sender As Object, e As EventArgs) _
    Handles picClose.MouseEnter, Panel3.MouseEnter
    Prilelia.Excelerator.Forms.CustomDraw.FillControlWithBorder(Panel3, True, False, 5, System.Drawing.Color.DarkRed)
  End Sub

  Private Sub GrpCloseMouseLeave(sender As Object, e As EventArgs) _
    Handles picClose.MouseLeave, Panel3.MouseLeave
    ' Undoes the dark red fill drawn on MouseEnter.
    Panel3.BackgroundImage = Nothing
    Panel3.BackColor = Color.Transparent
  End Sub
  #End Region

  #Region " Move "
  Private Sub Panel1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseDown, _
    lblTitle.MouseDown
    If e.Button = System.Windows.Forms.MouseButtons.Left Then
      Prilelia.Excelerator.Forms.CustomDraw.MouseDown(sender, e)
    End If
  End Sub

  ''' <summary>
  ''' MouseMove and MouseUp pass the form itself, not the panel or label that raised the event.
  ''' </summary>
  Private Sub Panel1MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseMove, _
    lblTitle.MouseMove
    If e.Button = System.Windows.Forms.MouseButtons.Left Then
      Prilelia.Excelerator.Forms.CustomDraw.MouseMove(Me, e)
    End If
  End Sub

  Private Sub Panel1MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseUp, _
    lblTitle.MouseUp
    If e.Button = System.Windows.Forms.MouseButtons.Left Then
      Prilelia.Excelerator.Forms.CustomDraw.MouseUp(Me, e)
    End If
  End Sub
  #End Region
#End Region

#Region " Custom Draw "
  Private Sub EnterpriseLoginPaint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
    PaintControls(False)
  End Sub
  
  Private Sub PaintControls(ByVal force As Boolean)
    ' Only the first Paint draws, unless force is True.
    If Not _isDone Or force Then
      _isDone = True
      Prilelia.Excelerator.Forms.CustomDraw.FillControlWithBorder(Panel1, False, False, 0, Nothing)
      Prilelia.Excelerator.Forms.CustomDraw.FillControlWithBorder(Panel2, True, True, 0, Color.Transparent)
      Prilelia.Excelerator.Forms.CustomDraw.FillControlWithBorder(Me, False, True, 5, Nothing)
    End If
  End Sub
#End Region

End Class
End Namespace
