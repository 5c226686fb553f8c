' A dialog for editing a Designer.ColumnColours value. The constructor or the ColumnColours
' property supplies it, and Load copies its flags and colours into the check boxes and swatch text
' boxes. The colour buttons recolour a swatch from a ColorDialog. Save writes the check states and
' swatch colours back through ColumnColours, sets DialogResult to OK and raises SaveSelected,
' while Exit closes without writing anything.
Imports Prilelia.Excelerator
Imports Prilelia.Excelerator.Shared

Namespace Prilelia.Excelerator.Shared.Forms
Friend Class frmColourPallet
    Inherits Global.Prilelia.Excelerator.Forms.ExceleratorBaseForm

    ''' <summary>
    ''' True only after Save is clicked; Load resets it to False, so a caller can check it after the
    ''' dialog closes.
    ''' </summary>
    Public ReadOnly Property SaveSelected As Boolean
        Get
            SaveSelected = _SaveSelected
        End Get
    End Property

    Public Property ColumnColours() As Designer.ColumnColours
        Get
            ColumnColours = _ColumnColours
        End Get
        Set(ByVal value As Designer.ColumnColours)
            _ColumnColours = value
        End Set
    End Property

    Private Sub chkAltRngColor_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAltRngColor.CheckStateChanged
        pnlAltColour.Enabled = chkAltRngColor.Checked
    End Sub

    ''' <summary>
    ''' Clearing the range box also clears the alternate box, and that change raises the alternate
    ''' handler, which disables pnlAltColour too.
    ''' </summary>
    Private Sub chkRngColor_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkRngColor.CheckStateChanged
        If (chkRngColor.Checked) Then
            pnlColumnColours.Enabled = True
        Else
            pnlColumnColours.Enabled = False
            chkAltRngColor.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' SetControls reads _ColumnColours, so the value must be assigned before the form loads.
    ''' </summary>
    Private Sub frmColourPallet_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Call SetControls()
        _SaveSelected = False

        Me.Text = lblTitle.Text
        Me.Icon = UserControls.CustomDraw.SetFormIcon
    End Sub

    Private Sub frmColourPallet_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    ''' <summary>
    ''' The handlers are called directly because setting Checked to its current value raises no
    ''' event. For example, with EnableRangeColour False and the box already unchecked, only the
    ''' direct call disables pnlColumnColours.
    ''' </summary>
    Private Sub SetControls()
        With _ColumnColours
            chkRngColor.Checked = _ColumnColours.EnableRangeColour
            chkAltRngColor.Checked = _ColumnColours.EnableAlternateRangeColour
            Call chkRngColor_CheckStateChanged(chkRngColor, New EventArgs)
            Call chkAltRngColor_CheckStateChanged(chkAltRngColor, New EventArgs)
            If .EnableRangeColour Then
                txtClmColour.BackColor = _ColumnColours.ColumnColour
                txtHeadColour.BackColor = _ColumnColours.HeadingColour
                If _ColumnColours.EnableAlternateRangeColour Then
                    txtAltColour.BackColor = _ColumnColours.AlternateColumnColour
                Else
                    ' Swatches whose colour option is off show White rather than the stored
                    ' colour.
                    txtAltColour.BackColor = System.Drawing.Color.White
                End If
            Else
                txtClmColour.BackColor = System.Drawing.Color.White
                txtHeadColour.BackColor = System.Drawing.Color.White
                txtAltColour.BackColor = System.Drawing.Color.White

            End If
        End With
    End Sub
    ''' <summary>
    ''' Makes the one-off border drawing in the Paint handler run only on the first paint.
    ''' </summary>
    Private IsDone As Boolean = False
    Private Sub frmColourPallet_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        If Not IsDone Then
            IsDone = True
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            UserControls.CustomDraw.FillControlWithBorder(Panel2, False, True)
            UserControls.CustomDraw.FillControlWithBorder(pnlColumnColours, False, True, 5)
            UserControls.CustomDraw.FillControlWithBorder(pnlAltColour, False, True, 5)
            UserControls.CustomDraw.FillControlWithBorder(Me, False, True, 5)
        End If

    End Sub

    ''' <summary>
    ''' Both flags are always written, but colours only for enabled options. With the alternate
    ''' option off, AlternateColumnColour keeps its earlier value.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        With ColumnColours
            .EnableRangeColour = chkRngColor.Checked
            .EnableAlternateRangeColour = chkAltRngColor.Checked
            If .EnableRangeColour = True Then
                .HeadingColour = txtHeadColour.BackColor
                .ColumnColour = txtClmColour.BackColor
                If .EnableAlternateRangeColour Then
                    .AlternateColumnColour = txtAltColour.BackColor
                End If
            End If

            Me.DialogResult = Windows.Forms.DialogResult.OK
        End With

        ' Set before Close so the caller sees it once the dialog returns.
        _SaveSelected = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Leaves ColumnColours unchanged and SaveSelected False.
    ''' </summary>
    Private Sub cmbExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    Public Sub New(ByVal ColumnColours As Designer.ColumnColours)
        ' Runs the parameterless constructor first so the form's controls exist before the value
        ' is stored.
        Me.New()
        _ColumnColours = ColumnColours

    End Sub

    ''' <summary>
    ''' Shared by the three colour buttons, and the target swatch is picked by the button's Name.
    ''' Any name other than cmdClmColour or cmdAltColour goes to the heading swatch, and cancelling
    ''' the dialog changes nothing.
    ''' </summary>
    Private Sub cmdClmColour_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClmColour.Click, cmdHeadColour.Click, cmdAltColour.Click
        With ColorDialog1
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim txtColour As Windows.Forms.TextBox
                With CType(sender, Windows.Forms.Button)
                    Select Case .Name
                        Case "cmdClmColour"
                            txtColour = txtClmColour
                        Case "cmdAltColour"
                            txtColour = txtAltColour
                        Case Else
                            txtColour = txtHeadColour
                    End Select
                End With

                txtColour.BackColor = .Color
            End If
        End With
    End Sub

    Private _ColumnColours As Designer.ColumnColours
    Private _SaveSelected As Boolean


End Class
End Namespace
