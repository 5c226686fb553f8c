
Namespace Global.Prilelia.Excelerator.Shared.Forms

    ''' <summary>
    ''' Shows what the add-in is doing in Excel's status bar while a window is being prepared,
    ''' and hands the status bar back to Excel afterwards.
    ''' </summary>
    Public NotInheritable Class Progress

        Private Sub New()
        End Sub

        Private Shared ReadOnly Property ExcelApp As Microsoft.Office.Interop.Excel.Application
            Get
                Dim addin = AddinExpress.MSO.ADXAddinModule.CurrentInstance
                Return If(addin Is Nothing, Nothing, TryCast(addin.HostApplication, Microsoft.Office.Interop.Excel.Application))
            End Get
        End Property

        Public Shared Sub ShowProgress(message As String)
            Dim app = ExcelApp
            If app IsNot Nothing Then app.StatusBar = If(String.IsNullOrEmpty(message), "Please wait...", message)
        End Sub

        Public Shared Sub HideProgress()
            Dim app = ExcelApp
            If app IsNot Nothing Then app.StatusBar = False
        End Sub

    End Class

End Namespace
