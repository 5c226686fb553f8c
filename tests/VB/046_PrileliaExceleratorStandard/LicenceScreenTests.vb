Imports Prilelia.API.Common.Licence
Imports Prilelia.Excelerator.Standard
Imports Prilelia.Licence.Online
Imports Xunit

Namespace ExceleratorStandard

    ''' <summary>
    ''' The licence screen of a module, on a computer that holds no licence (needs a display).
    ''' </summary>
    Public Class LicenceScreenTests

        ''' <summary>
        ''' A module's licence, as each server API's LicenceServiceFactory makes it.
        ''' </summary>
        Private Class NLJournalLicence
            Inherits LicenceService
            Public Overrides ReadOnly Property ProductCode As String = "ES200NLJSTPR"
            Public Overrides ReadOnly Property EnterpriseProductCode As String = "ES200NLJENPR"
        End Class

        <Fact>
        Public Sub TheLicenceScreenShowsTheModuleUnlicensed()
            Dim licence As New NLJournalLicence With {.LicenceCheck = New StandardLicenceCheck}

            Using screen As New frmLic(licence, Nothing)
                AddHandler screen.Shown, Sub() screen.Close()
                screen.Display()

                Assert.Equal("No valid licence was found. Have you registered your computer?", screen.lblMessage.Text)
                Assert.Equal("Close", screen.cmdContinue.Text)
            End Using
        End Sub

    End Class

End Namespace
