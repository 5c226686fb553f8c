''' <summary>
''' The adjustment columns an analysis sheet gets and whether it is a sheet of its own
''' (frmSheetName sets them), kept as the user's last choice.
''' </summary>
Public Class AdjustmentOptions
    Public Property ShowPostingCode As Boolean
    Public Property ShowDescription As Boolean
    Public Property ShowAnalysis1 As Boolean
    Public Property ShowAnalysis2 As Boolean
    Public Property ShowAnalysis3 As Boolean
    Public Property CreateSepSheet As Boolean

    Public Sub SaveSettings()
        My.Settings.AdjustmentOptions = Global.Prilelia.Excelerator.Core.ObjectXMLSerializer(Of AdjustmentOptions).SaveToString(Me)
        My.Settings.Save()
    End Sub

    ''' <summary>Nothing saved yet leaves every option off.</summary>
    Public Sub LoadSettings()
        If String.IsNullOrWhiteSpace(My.Settings.AdjustmentOptions) Then Return
        Dim saved = Global.Prilelia.Excelerator.Core.ObjectXMLSerializer(Of AdjustmentOptions).FromString(My.Settings.AdjustmentOptions)
        ShowPostingCode = saved.ShowPostingCode
        ShowDescription = saved.ShowDescription
        ShowAnalysis1 = saved.ShowAnalysis1
        ShowAnalysis2 = saved.ShowAnalysis2
        ShowAnalysis3 = saved.ShowAnalysis3
        CreateSepSheet = saved.CreateSepSheet
    End Sub
End Class
