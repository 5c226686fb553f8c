' Builds one label and text box pair for each module name inside TableLayoutPanel1, then sizes the
' control to fit the panel. DataEntered later scans the same panel and reports whether the user
' has typed into any of those boxes. The module list can be applied only once.
Namespace UserControls
Public Class DBModulesEntry

    Public Sub Initialise()

    End Sub

    Public Function DataEntered() As Boolean
        ' Only TextBox controls are checked, so the generated labels never count as input. Text
        ' that is only whitespace counts as empty.
        For Each lCtl As Control In TableLayoutPanel1.Controls
            If TypeOf lCtl Is TextBox Then
                If lCtl.Text.Trim <> String.Empty Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    Public Sub InitialiseModuleList(ModuleList As String())
        ' Any existing controls make this a no-op, so a second call cannot add duplicate label and
        ' box pairs.
        If TableLayoutPanel1.Controls.Count > 0 Then
            Exit Sub
        End If

        For Each lModule As String In ModuleList
            Dim lLabel As New Label
            lLabel.TextAlign = ContentAlignment.MiddleRight
            lLabel.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom
            lLabel.Name = "lblModule_" & lModule
            lLabel.Width = 40
            lLabel.AutoSize = True
            lLabel.Top = 0
            lLabel.Text = lModule
            lLabel.Font = New Font("Tahoma", 9, FontStyle.Regular)

            Dim lDB As New TextBox
            lDB.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom
            lDB.Name = "txtModule_" & lModule
            lDB.Font = New Font("Tahoma", 9, FontStyle.Regular)

            TableLayoutPanel1.Controls.Add(lLabel)
            TableLayoutPanel1.Controls.Add(lDB)

            lLabel = Nothing
            lDB = Nothing
        Next

        ' Sets the height so the bottom edge of the control lines up with the bottom of the panel
        ' after the rows are added.
        Me.Height = TableLayoutPanel1.Top + TableLayoutPanel1.Height
    End Sub

End Class
End Namespace
