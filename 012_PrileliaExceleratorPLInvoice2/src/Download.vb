''' <summary>
''' A borderless dialog that lets the user pick one batch from the Batches list and reports the
''' choice through SelectedBatch after it closes. Batches must be set before the form loads, because
''' Load copies it into the combo box. OK stores the combo text, while Cancel or the close panel
''' store an empty string. The heading panel and title label drag the window through the shared
''' CustomDraw mouse helpers.
''' </summary>
Public Class Download

    Public Property SelectedBatch As String
    Public Property Batches As List(Of String)


    ''' <summary>
    ''' Set on the first paint so the borders are drawn only once, unless PaintControls is called
    ''' with force True.
    ''' </summary>
    Private _isDone As Boolean
    Private Sub PaintControls(ByVal force As Boolean)
        If (Not _isDone) Or force = True Then
            _isDone = True

            Forms.CustomDraw.FillControlWithBorder(Me.pnlHeading, False, False, 0, Nothing)
            Forms.CustomDraw.FillControlWithBorder(Me, False, True, 5, Nothing)
        End If
    End Sub

    Private Sub GrpCloseClick(sender As Object, e As EventArgs) Handles Panel3.Click
        ' Closing through the Cancel button means SelectedBatch ends up empty.
        cmdCancel.PerformClick()
    End Sub

    Private Sub GrpCloseMouseEnter(sender As Object, e As EventArgs) Handles Panel3.MouseEnter
        Forms.CustomDraw.FillControlWithBorder(Panel3, True, False, 5, Color.DarkRed)
    End Sub

    Private Sub GrpCloseMouseLeave(sender As Object, e As EventArgs) Handles Panel3.MouseLeave
        Panel3.BackgroundImage = Nothing
        Panel3.BackColor = Color.Transparent
    End Sub


    Private Sub Panel1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pnlHeading.MouseDown, lblTitle.MouseDown
        ' The held-buttons name equals "Left" only when the left button is pressed alone, so a
        ' combination such as "Left, Right" does not start a drag.
        If String.Compare(Control.MouseButtons.ToString, "Left") = 0 Then
            Forms.CustomDraw.MouseDown(sender, e)
        End If
    End Sub

    Private Sub Panel1MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pnlHeading.MouseMove, lblTitle.MouseMove
        If String.Compare(Control.MouseButtons.ToString, "Left") = 0 Then
            Forms.CustomDraw.MouseMove(Me, e)
        End If
    End Sub

    Private Sub Panel1MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pnlHeading.MouseUp, lblTitle.MouseUp
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Forms.CustomDraw.MouseUp(Me, e)
        End If
    End Sub

    Private Sub PopulateBatchCombo()
        Try
            Dim items As New List(Of String)
            Dim itemNames As New List(Of String)
            Dim itemCodes As New List(Of String)

            ' If Batches is Nothing, this throws and the error is rethrown out of Load.
            For Each rec As String In Batches
                items.Add(rec)
            Next

            Me.cboBatch.DataSource = items


        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub Download_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        PaintControls(False)
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click, cmdCancel.Click
        ' OK and Cancel are told apart by the button caption, so changing the "&OK" text makes OK
        ' act as Cancel.
        If DirectCast(sender, Button).Text = "&OK" Then
            SelectedBatch = cboBatch.Text
        Else
            SelectedBatch = String.Empty
        End If
        Me.Close()

    End Sub

    Private Sub Download_Load(sender As Object, e As EventArgs) Handles Me.Load
        PopulateBatchCombo()
    End Sub
End Class
