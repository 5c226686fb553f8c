' Shows help files for the user interface. Both ShowHelp overloads end in the three-argument one.
' That overload falls back to DefaultHelpFile and tries the path as given, then tries it against
' the assembly's directory. If none is found, it shows a "Help is not available." message instead
' of opening anything.
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.UI
Imports Prilelia.Wpf
Namespace Prilelia.Excelerator.Sage200.Standard
Public Class HelpProvider
    Implements IHelpProvider

    Private _DefaultFile As String

    ''' <summary>
    ''' Passes Nothing as the control, so the help window is opened without a parent control.
    ''' </summary>
    Public Sub ShowHelp(ByVal helpFile As String, ByVal navigationKey As String) Implements IHelpProvider.ShowHelp
        ShowHelp(Nothing, helpFile, navigationKey)
    End Sub

    Public Property DefaultHelpFile As String Implements IHelpProvider.DefaultHelpFile
        Get
            Return _DefaultFile
        End Get
        Set(value As String)
            _DefaultFile = value
        End Set
    End Property

    Public Sub ShowHelp(ByVal control As System.Windows.Forms.Control, ByVal helpFile As String, ByVal navigationKey As String) Implements IHelpProvider.ShowHelp
        ' Only Nothing or empty names take the default; a whitespace-only name is left as is and
        ' caught by the next check.
        If String.IsNullOrEmpty(helpFile) Then helpFile = DefaultHelpFile
        If String.IsNullOrWhiteSpace(helpFile) Then
            CustomMessage.ShowMessage("Help is not available.",
                                      "Help",
                                      MessageBoxIcon.Information,
                                      MessageBoxButtons.OK,
                                      MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        'We expect that the help file will need the local path but this is not provided.
        Dim fullhelpFile As String = helpFile
        ' File.Exists resolves a relative name against the current working directory first.
        If Not System.IO.File.Exists(fullhelpFile) Then
            ' Path.Combine returns the second part unchanged when it is already rooted; for
            ' example, "guide.chm" becomes guide.chm in the folder holding this assembly.
            fullhelpFile = System.IO.Path.Combine(
                System.IO.Path.GetDirectoryName(Me.GetType().Assembly.Location),
                fullhelpFile
            )
            If Not System.IO.File.Exists(fullhelpFile) Then
                CustomMessage.ShowMessage("Help is not available.",
                                          "Help",
                                          MessageBoxIcon.Information,
                                          MessageBoxButtons.OK,
                                          MessageBoxDefaultButton.Button1)
                Exit Sub
            End If
        End If

        ' Help.ShowHelp opens the resolved file and passes navigationKey as the location or
        ' keyword to show in it.
        System.Windows.Forms.Help.ShowHelp(control, fullhelpFile, navigationKey)
    End Sub
End Class
End Namespace
