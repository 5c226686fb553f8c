Imports System.Windows.Forms
Imports Prilelia.Excelerator.Forms
Imports Xunit

''' <summary>The add-in's own message box, shown under Xvfb: a timer on the dialog's thread reads
''' what the open form shows and clicks one of its buttons.</summary>
Public Class CustomMessageTests

    <Fact>
    Public Sub ShowsTitleMessageAndButtonsAndReturnsTheClickedButton()
        Dim shown As New List(Of String)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                Dim form = Application.OpenForms.OfType(Of CustomMessage)().FirstOrDefault()
                ' Ticks start before ShowMessage opens the form, so each tick returns until the
                ' form is visible. Stopping the timer first makes the read and the click happen
                ' once. The WinForms timer ticks on this thread through the modal dialog's message
                ' loop.
                If form Is Nothing OrElse Not form.Visible Then Return
                timer.Stop()
                shown.Add(form.Text)
                shown.AddRange(form.Controls.OfType(Of Label)().Select(Function(l) l.Text))
                Dim buttons = form.Controls.OfType(Of Button)().ToList()
                shown.AddRange(buttons.Select(Function(b) "[" & b.Text & "]"))
                buttons.First(Function(b) b.Text = "No").PerformClick()
            End Sub
        timer.Start()

        ' The title is passed with spaces around it, and the check that follows expects "Save
        ' orders", so the form shows the title trimmed.
        Dim result = CustomMessage.ShowMessage("3 rows will be saved.", " Save orders ", MessageBoxIcon.Question, MessageBoxButtons.YesNo)
        timer.Dispose()

        Assert.Equal(DialogResult.No, result)
        Assert.Equal("Save orders", shown(0))
        Assert.Contains("3 rows will be saved.", shown)
        ' Sorting descending puts "[Yes]" before "[No]" ('Y' sorts after 'N'), so the check holds
        ' whatever order the form keeps its buttons in.
        Assert.Equal({"[Yes]", "[No]"}, shown.Where(Function(s) s.StartsWith("[")).OrderByDescending(Function(s) s))
    End Sub

End Class
