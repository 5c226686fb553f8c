' A borderless dialog where the user chooses one licence algorithm from AvailableAlgorithms, which
' maps keys to display names. On load it reads the licence settings from ExConfiguration, lists
' the names and checks the entry whose key matches the stored AlgorithmKey. OK writes the chosen
' key back through SaveLicenceSettings. The caller must set AvailableAlgorithms before the form
' loads, because Load enumerates it. The custom border, hover effect on the close panel and
' drag-to-move behaviour are drawn and handled through Forms.CustomDraw.
Option Explicit On

Imports System.Configuration
Imports Prilelia.Excelerator.Standard.Configuration

Friend Class frmLicenceMethods


    Property ExConfiguration As IStandardExConfiguration
    Property AvailableAlgorithms As Dictionary(Of Integer, String)
    Private _exceleratorSettings As LicenceSettings

    Public Sub New(exConfig As Prilelia.Excelerator.Configuration.IExConfiguration)
        InitializeComponent()
        ' Passing in a configuration that does not implement IStandardExConfiguration makes this
        ' cast throw.
        ExConfiguration = CType(exConfig, IStandardExConfiguration)
    End Sub

    Private Sub CancelButton_Renamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton_Renamed.Click
        Me.Close()
    End Sub


    Private Sub frmLicenceMethods_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


        Try
            Me.Text = lblTitle.Text
            Me.Icon = Forms.CustomDraw.SetFormIcon()
            picIcon.Image = Forms.CustomDraw.SetFormIcon.ToBitmap


            _exceleratorSettings = ExConfiguration.GetLicenceSettings()

            algorithmListBox.Items.Clear()
            ' Items are added in dictionary enumeration order, so a list index matches the
            ' position returned by ElementAt in OKButton_Click.
            For Each item In AvailableAlgorithms
                Dim index As Integer = algorithmListBox.Items.Add(item.Value)
                If item.Key = _exceleratorSettings.AlgorithmKey Then algorithmListBox.SetItemChecked(index, True)
            Next

        Catch ex As Exception
            MsgBox("Error found:" & ex.Message)
        End Try
    End Sub


    Private Sub OKButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OKButton.Click

        If algorithmListBox.SelectedItem IsNot Nothing Then
            ' The key saved is the one at the highlighted row's position, not necessarily the
            ' checked row. For example, highlighting the third row saves the key of the
            ' dictionary's third entry.
            _exceleratorSettings.AlgorithmKey = AvailableAlgorithms.ElementAt(algorithmListBox.SelectedIndex).Key

            ExConfiguration.SaveLicenceSettings(_exceleratorSettings)
        End If

        ' The form closes whether or not anything was saved.
        Me.Close()
    End Sub


    ''' <summary>
    ''' Ensures the border drawing in PaintControl runs on the first paint only, rather than on
    ''' every repaint.
    ''' </summary>
    Private isDone As Boolean = False

    Private Sub PaintControl(sender As Object, e As PaintEventArgs) Handles MyBase.Paint

        If isDone = False Then
            isDone = True

            FormBorderStyle = Windows.Forms.FormBorderStyle.None '  this keeps our border style
            Forms.CustomDraw.FillControlWithBorder(Me.Panel1, False, False, 0, Nothing)
            Forms.CustomDraw.FillControlWithBorder(Me.Panel2, False, True, 0, Nothing)
            Forms.CustomDraw.FillControlWithBorder(Me, False, True, 5, Nothing)
        End If

    End Sub

    Private Sub grpClose_Click(sender As Object, e As EventArgs) Handles Panel3.Click, picClose.Click
        Me.CancelButton_Renamed.PerformClick()
    End Sub

    Private Sub grpClose_MouseEnter(sender As Object, e As EventArgs) Handles Panel3.MouseEnter, picClose.MouseEnter
        Forms.CustomDraw.FillControlWithBorder(Me.Panel3, True, False, 5, Color.DarkRed)
    End Sub

    Private Sub grpClose_MouseLeave(sender As Object, e As EventArgs) Handles Panel3.MouseLeave, picClose.MouseLeave
        Panel3.BackgroundImage = Nothing
        Panel3.BackColor = Color.Transparent
    End Sub

    '  move the form when you ...
    Private Sub Panel1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseDown, lblTitle.MouseDown
        ' Compares the name of the currently pressed mouse buttons, so drags start only when
        ' exactly the left button is down.
        If String.Compare(MouseButtons.ToString, "Left") = 0 Then Forms.CustomDraw.MouseDown(sender, e)
    End Sub

    Private Sub Panel1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseMove, lblTitle.MouseMove
        If String.Compare(MouseButtons.ToString, "Left") = 0 Then Forms.CustomDraw.MouseMove(Me, e)
    End Sub

    Private Sub Panel1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseUp, lblTitle.MouseUp
        If String.Compare(MouseButtons.ToString, "Left") = 0 Then Forms.CustomDraw.MouseUp(Me, e)
    End Sub


    Private Sub algorithmListBox_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles algorithmListBox.ItemCheck

        ' Unchecking every other row keeps at most one algorithm checked. The nested
        ' SetItemChecked(False) calls raise ItemCheck again with Unchecked, which skips this loop
        ' and so does not recurse further.
        If e.NewValue = CheckState.Checked Then
            For index = 0 To algorithmListBox.Items.Count - 1
                If Not e.Index = index Then
                    algorithmListBox.SetItemChecked(index, False)
                End If
            Next
        End If

    End Sub
End Class
