' Passes the journals API to DownPosted1 on load and shows or hides its two transaction-listing
' buttons by DoDisplayDropdowns.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports System.Windows

Public Class DownloadPosted
    Inherits Forms.ExceleratorBaseForm

    Public Property NLJournalsAPI As INLJournalsAPI

    Public Property DoDisplayDropdowns As Boolean

    ''' <summary>
    ''' Set both properties before the form loads, because they are read only here.
    ''' </summary>
    Private Sub FormLoad(sender As Object, e As EventArgs) Handles Me.Load
        With DownPosted1
            .NLJournalsAPI = NLJournalsAPI
            .btnListTransactions.Visibility = If(DoDisplayDropdowns, Visibility.Visible, Visibility.Hidden)
            .btnListTransactionsByGroup.Visibility = If(DoDisplayDropdowns, Visibility.Visible, Visibility.Hidden)
        End With
    End Sub

End Class
