Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.Wpf

Public Class Download
#Region "Properties"
    Public Property Title As String
    Public Property ListPrompt As String = "Select Batch"
    Public Property SelectedBatchNumber As String
    Public Property Operation As Integer
    Public Property FinanceBatchList As List(Of Prilelia.IxleVo.Finance.Types.Financial.FinancialBatchDTO)
#End Region

#Region "Methods"

    Private Sub PopulateBatchList()
        'We do not want the combo box to show the batch id for the user
        'just the batch number.

        'Hence we do not bind to the list of objects but rather the actual batch number list.
        Dim batchNumbers As New List(Of String)

        For Each thisFinancialBatchDTO In FinanceBatchList
            batchNumbers.Add(thisFinancialBatchDTO.BatchNo)
        Next

        cmbBatchList.DataSource = batchNumbers
    End Sub

#End Region

#Region "EventHandlers"
    Private Sub cmdOk_Click() Handles OkButton1.ButtonClicked
        ' Text is read rather than SelectedItem, and the combo box keeps its default editable
        ' style, so a typed value is returned as well; with an empty list this is an empty string.
        SelectedBatchNumber = cmbBatchList.Text
        Close()
    End Sub
    Private Sub Download_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Load errors are shown, not thrown, so the form still opens.
        Try
            If ListPrompt Is Nothing Then
                Throw New Exception("ListPrompt not set for Download form")
            End If
            ' Title has no default, so callers must set it before showing the form.
            If Title Is Nothing Then
                Throw New Exception("Title not set for Download form")
            End If
            If FinanceBatchList Is Nothing Then
                Throw New Exception("FinanceBatchList not set for Download form")
            End If

            PopulateBatchList()
            lblBatchNumPrompt.Text = ListPrompt
            lblTitle.Text = Title
        Catch ex As Exception
            CustomMessage.ShowException(ex)
        End Try
    End Sub
    Private Sub CancelButton1_Click() Handles CancelButton1.ButtonClicked
        ' Empty marks a cancel. Closing the form any other way leaves SelectedBatchNumber
        ' unchanged.
        SelectedBatchNumber = String.Empty
        Me.Close()
    End Sub
#End Region

End Class
