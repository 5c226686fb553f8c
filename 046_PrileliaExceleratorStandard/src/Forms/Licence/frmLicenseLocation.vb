' Shows a borderless, custom-drawn dialog in which the user chooses to keep licence data in the
' registry or at an alternate file path. The caller sets bUseRegistry, bUseAlternatePath and
' sAlternatePath before showing the form. Load copies those fields into the controls. OK copies
' the control states back and sets bIsOKSelected. Cancel and the close panel leave the fields as
' they were, with bIsOKSelected False. The file also holds a plain property class of licence
' details that the dialog itself does not touch.
Option Strict Off
Option Explicit On

Imports Prilelia.Excelerator.Forms

Namespace Forms.Licence
    Public Class LicenceEmailInfo
        Public Property Product As String
        Public Property LicenceMethod As String
        Public Property LicenceType As Prilelia.API.Types.Licence.LicenceType
        Public Property CompanyName As String
        Public Property PhoneNumber As String
        Public Property AdditionalInformation As String
        Public Property PurchaseOrderNumber As String

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Sets five of the seven properties; Product and LicenceMethod stay Nothing until assigned
        ''' separately.
        ''' </summary>
        Public Sub New(ByVal LicenceType As Prilelia.API.Types.Licence.LicenceType, ByVal CompanyName As String, ByVal PhoneNumber As String, ByVal AdditionalInformation As String, ByVal PurchaseOrderNumber As String)
            Me.LicenceType = LicenceType
            Me.CompanyName = CompanyName
            Me.PhoneNumber = PhoneNumber
            Me.AdditionalInformation = AdditionalInformation
            Me.PurchaseOrderNumber = PurchaseOrderNumber
        End Sub
    End Class
    Friend Class frmLicenseLocation
        Inherits System.Windows.Forms.Form
        ''' <summary>
        ''' Read by the caller after the dialog closes; it is True only when the OK handler ran
        ''' last.
        ''' </summary>
        Public bIsOKSelected As Boolean
        Public sAlternatePath As String
        Public bUseAlternatePath As Boolean
        Public bUseRegistry As Boolean

        Private Sub CancelButton_Renamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton_Renamed.Click
            bIsOKSelected = False
            Close()
        End Sub

        Private Sub chkUseAlternateFileLocation_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkUseAlternateFileLocation.CheckStateChanged
            SetEnabledControls()
        End Sub

        Private Sub chkUSeRegistry_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkUseRegistry.CheckStateChanged
            SetEnabledControls()
        End Sub

        Private Sub frmLicenseLocation_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
            ' Both alternate-location controls are hidden on every load, yet their values are
            ' still loaded here and returned on OK.
            chkUseAlternateFileLocation.Visible = False
            txtAlternateLocation.Visible = False

            ' IIf returns Object, which Option Strict Off converts to CheckState. Assigning
            ' CheckState raises CheckStateChanged, so SetEnabledControls may already run here,
            ' before the explicit call below.
            chkUseAlternateFileLocation.CheckState = IIf(bUseAlternatePath, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            chkUseRegistry.CheckState = IIf(bUseRegistry, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
            txtAlternateLocation.Text = sAlternatePath
            Me.Text = lblTitle.Text
            Me.Icon = CustomDraw.SetFormIcon()
            picIcon.Image = CustomDraw.SetFormIcon.ToBitmap

            SetEnabledControls()
            ' Reset after loading so that closing by any route other than OK reports a cancel.
            bIsOKSelected = False
        End Sub

        Private Sub OKButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OKButton.Click
            bIsOKSelected = True
            ' The fields are written back only on this path, so a cancelled dialog returns the
            ' values the caller supplied.
            bUseAlternatePath = IIf(chkUseAlternateFileLocation.CheckState = System.Windows.Forms.CheckState.Checked, True, False)
            bUseRegistry = IIf(chkUseRegistry.CheckState = System.Windows.Forms.CheckState.Checked, True, False)
            sAlternatePath = txtAlternateLocation.Text

            Close()
        End Sub

        ''' <summary>
        ''' The registry choice takes priority. For example, if Registry is checked while Alternate
        ''' is checked, Alternate is cleared, which raises its CheckStateChanged and re-enters this
        ''' method through the same branch. lblAlternateLocation is only updated in the Else branch,
        ''' so it keeps its previous state while the registry is chosen.
        ''' </summary>
        Private Sub SetEnabledControls()
            If chkUseRegistry.CheckState = System.Windows.Forms.CheckState.Checked Then
                chkUseAlternateFileLocation.CheckState = System.Windows.Forms.CheckState.Unchecked
                chkUseAlternateFileLocation.Enabled = False
                txtAlternateLocation.Enabled = False
            Else
                chkUseAlternateFileLocation.Enabled = True
                txtAlternateLocation.Enabled = IIf(chkUseAlternateFileLocation.CheckState = System.Windows.Forms.CheckState.Checked, True, False)
                lblAlternateLocation.Enabled = IIf(chkUseAlternateFileLocation.CheckState = System.Windows.Forms.CheckState.Checked, True, False)
            End If
        End Sub

        ''' <summary>
        ''' Makes the one-time styling in PaintControl run on the first paint only.
        ''' </summary>
        Dim isDone As Boolean = False

        ''' <summary>
        ''' Paint fires repeatedly, so removing the border and filling the panels happens once, on
        ''' the first paint.
        ''' </summary>
        Private Overloads Sub PaintControl(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
            If Not isDone Then
                isDone = True
                Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None

                CustomDraw.FillControlWithBorder(Panel1, False, False, 0, Nothing)
                CustomDraw.FillControlWithBorder(Panel2, False, True, 0, Nothing)
                CustomDraw.FillControlWithBorder(Me, False, True, 5, Nothing)
            End If
        End Sub

        Private Sub grpClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picClose.Click, Panel3.Click
            ' Routes the custom close button through Cancel, so bIsOKSelected stays False and the
            ' fields stay unchanged.
            Me.CancelButton_Renamed.PerformClick()
        End Sub

        Private Sub grpClose_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles picClose.MouseEnter, Panel3.MouseEnter
            ' This hover highlight stays until MouseLeave clears the background image and colour.
            CustomDraw.FillControlWithBorder(Me.Panel3, True, False, 5, Color.DarkRed)
        End Sub

        Private Sub grpClose_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles picClose.MouseLeave, Panel3.MouseLeave
            Me.Panel3.BackgroundImage = Nothing
            Me.Panel3.BackColor = Color.Transparent
        End Sub

        ''' <summary>
        ''' Dragging Panel1 or the title label moves the form, since the border was removed. Down
        ''' starts the drag, Move passes the form itself, and Up ends it. Each step acts only when
        ''' the button name compares equal to "Left".
        ''' </summary>
        Private Sub Panel1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseDown, lblTitle.MouseDown
            If Control.MouseButtons.ToString() = "Left" Then
                CustomDraw.MouseDown(sender, e)
            End If
        End Sub

        Private Sub Panel1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseMove, lblTitle.MouseMove
            If Control.MouseButtons.ToString() = "Left" Then
                CustomDraw.MouseMove(Me, e)
            End If
        End Sub

        Private Sub Panel1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseUp, lblTitle.MouseUp
            ' Unlike Down and Move, this handler checks the button reported in the event args
            ' rather than the current Control.MouseButtons state.
            If e.Button.ToString() = "Left" Then
                CustomDraw.MouseUp(Me, e)
            End If
        End Sub
    End Class
End Namespace
