' Resolves a help file and opens it through the Windows Forms help system, or shows a "Help is not
' available." message instead.
Imports System.IO
Imports System.Windows.Forms
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Forms

Public Class HelpProvider : Implements IHelpProvider

    Public Sub ShowHelp(helpFile As String, navigationKey As String) Implements IHelpProvider.ShowHelp
        ShowHelp(Nothing, helpFile, navigationKey)
    End Sub

    Public Property DefaultHelpFile() As String Implements IHelpProvider.DefaultHelpFile

    Public Sub ShowHelp(control As Control, helpFile As String, navigationKey As String) Implements IHelpProvider.ShowHelp

        ' Only null or empty falls back; a whitespace-only name is kept and rejected below.
        If String.IsNullOrEmpty(helpFile) Then helpFile = DefaultHelpFile

        ' Catches a whitespace-only argument and a missing or blank DefaultHelpFile.
        If String.IsNullOrWhiteSpace(helpFile) Then
            CustomMessage.ShowMessage("Help is not available.", "Help", MessageBoxIcon.Information, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
            Return
        End If

        Dim helpPath = helpFile
        ' A relative name is first tried against the current working directory, then against the
        ' folder of this assembly.
        If Not File.Exists(helpPath) Then
            helpPath = Path.Combine(Path.GetDirectoryName(Me.GetType.Assembly.Location), helpPath)
            If Not File.Exists(helpPath) Then
                CustomMessage.ShowMessage("Help is not available.", "Help", MessageBoxIcon.Information, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                Return
            End If
        End If

        ' Control is Nothing when called through the two-argument overload.
        System.Windows.Forms.Help.ShowHelp(control, helpPath, navigationKey)

    End Sub

End Class
