Imports Prilelia.API.Types.Licence
Imports Prilelia.Licence

''' <summary>
''' The "Unlock app" dialog of frmLic: applies an activation code from Prilelia to the licence
''' file. A code the licence does not accept is refused with the reason and nothing is written.
''' </summary>
Public Class frmUnlock
    Inherits Form

    Private ReadOnly _activationService As LicenceActivationService
    Friend ReadOnly txtActivationCode As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
    Friend ReadOnly lblMessage As New Label With {.Dock = DockStyle.Bottom, .Height = 40}
    Friend WithEvents cmdActivate As New Button With {.Text = "Activate", .Dock = DockStyle.Bottom}

    Public Sub New(licenceService As ILicenceService)
        _activationService = New LicenceActivationService With {.LicenceStore = New StandardFileLicenceStore}
        Text = "Unlock " & licenceService.ProductCode
        ClientSize = New Size(420, 220)
        StartPosition = FormStartPosition.CenterParent
        Controls.Add(txtActivationCode)
        Controls.Add(cmdActivate)
        Controls.Add(lblMessage)
    End Sub

    Private Sub cmdActivate_Click(sender As Object, e As EventArgs) Handles cmdActivate.Click
        Try
            _activationService.OverwriteLicence(txtActivationCode.Text)
            lblMessage.Text = "Product has been activated"
        Catch ex As Exception
            lblMessage.Text = ex.Message
        End Try
    End Sub
End Class
