Imports Prilelia.Lic.UI.Standard.Types

Namespace Summary
''' <summary>
''' Opens the licence summary and gives back the window's result once it closes.
''' </summary>
Public Class SummaryLauncher
    Public Function Launch(model As ISummaryModel) As Boolean
        Return New LicenceSummaryScreen(model).ShowDialog().GetValueOrDefault()
    End Function
End Class
End Namespace
