Imports System.Windows.Forms
Imports Prilelia.Excelerator.Forms
Imports Xunit

''' <summary>The WinForms pick list, shown under Xvfb: a timer on the dialog's thread reads the
''' rows the open form's list shows, picks the second and presses OK.</summary>
Public Class SimpleBrowseTests

    Public Class CurrencyRow
        Public Property Code As String
        Public Property Name As String
    End Class

    <Fact>
    Public Sub ShowsItsRowsAndReturnsThePickedRecord()
        Dim rows As New List(Of CurrencyRow) From {
            New CurrencyRow With {.Code = "GBP", .Name = "Pound Sterling"},
            New CurrencyRow With {.Code = "EUR", .Name = "Euro"}}
        Dim browse As New SimpleBrowseOfT(Of CurrencyRow)(rows, "", "Currencies")
        Dim shown As New List(Of String)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                ' ShowDialog blocks this thread, and the WinForms timer ticks through the dialog's
                ' message loop. Each tick returns until the form is visible.
                If Not browse.Visible Then Return
                timer.Stop()
                ' Find with True searches nested controls too. The list's rows are read as
                ' DataGridViewRows.
                Dim list = browse.Controls.Find("C1List1", True).OfType(Of C1.Win.C1List.C1List)().Single()
                For Each row As DataGridViewRow In list.Rows
                    ' Each row's cells are joined in column order with "|", so the first row reads
                    ' "GBP|Pound Sterling".
                    shown.Add(String.Join("|", row.Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value))))
                Next
                ' Index 1 is the second row, EUR. The final check expects that same object back,
                ' not an equal copy.
                list.SelectedIndex = 1
                browse.Controls.Find("cmdOK", True).OfType(Of Button)().Single().PerformClick()
            End Sub
        timer.Start()

        browse.ShowDialog()
        timer.Dispose()

        Assert.Equal({"GBP|Pound Sterling", "EUR|Euro"}, shown)
        Assert.Same(rows(1), browse.SelectedRecord)
    End Sub

End Class
