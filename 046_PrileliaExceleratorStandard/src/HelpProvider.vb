' Opens a help file at a navigation key, or shows a "Help is not available." message when no
' usable file is found. Both ShowHelp overloads end up in the three-argument one. It substitutes
' DefaultHelpFile for an empty name, then tries the path as given. If that fails, it tries the
' path again relative to the folder of the assembly holding this class.
Option Explicit On

Imports Prilelia.Excelerator.Core
Imports Prilelia.Wpf

Public Class HelpProvider
    Implements IHelpProvider

    Private _DefaultFile As String

    Public Sub ShowHelp(helpFile As String, navigationKey As String) Implements IHelpProvider.ShowHelp
        ' No owner control is passed, so Windows Forms opens help without a parent control.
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


    Public Sub ShowHelp(control As Windows.Forms.Control, helpFile As String, navigationKey As String) Implements IHelpProvider.ShowHelp

        If String.IsNullOrEmpty(helpFile) Then

            helpFile = DefaultHelpFile

        End If

        ' A whitespace-only name passes the empty check above and so never falls back to the
        ' default; it is caught here instead.
        If String.IsNullOrWhiteSpace(helpFile) Then
            CustomMessage.ShowMessage("Help is not available.", "Help", MessageBoxIcon.Asterisk, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)

        Else

            Dim fullHelpPath As String = helpFile
            If Not IO.File.Exists(fullHelpPath) Then
                ' For example, "app.chm" becomes "<assembly folder>\app.chm". Path.Combine returns
                ' the second path unchanged when that path is rooted.
                fullHelpPath = IO.Path.Combine(IO.Path.GetDirectoryName(Me.GetType.Assembly.Location), fullHelpPath)

                If Not IO.File.Exists(fullHelpPath) Then
                    CustomMessage.ShowMessage("Help is not available.", "Help", MessageBoxIcon.Asterisk, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
                    Return
                End If

            End If
            System.Windows.Forms.Help.ShowHelp(control, fullHelpPath, navigationKey)

        End If

    End Sub
End Class
