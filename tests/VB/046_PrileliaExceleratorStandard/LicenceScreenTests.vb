Imports Prilelia.API.Common.Licence
Imports Prilelia.Excelerator.Standard
Imports Prilelia.Licence.Online
Imports System.Windows.Forms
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
            ''' <summary>
            ''' Only the two product codes are overridden; everything else this licence does comes
            ''' from LicenceService.
            ''' </summary>
            Public Overrides ReadOnly Property ProductCode As String = "ES200NLJSTPR"
            Public Overrides ReadOnly Property EnterpriseProductCode As String = "ES200NLJENPR"
        End Class

        <Fact>
        Public Sub TheLicenceScreenShowsTheModuleUnlicensed()
            ' With the standard check on a computer holding no licence, the screen has to show its
            ' unlicensed state.
            Dim licence As New NLJournalLicence With {.LicenceCheck = New StandardLicenceCheck}

            Using screen As New frmLic(licence, Nothing)
                ' Closing from Shown lets Display return once the form has appeared. Its labels
                ' can still be read afterwards because Using has not yet disposed it.
                AddHandler screen.Shown, Sub() screen.Close()
                screen.Display()

                Assert.Equal("No valid licence was found. Have you registered your computer?", screen.lblMessage.Text)
                Assert.Equal("Close", screen.cmdContinue.Text)
            End Using
        End Sub

        ''' <summary>
        ''' Licence Configuration, from the screen's menu: it lists the licence code's machine
        ''' identifier methods, ticks the stored one and saves the one picked (the stored key is put
        ''' back afterwards).
        ''' </summary>
        <Fact>
        Public Sub LicenceConfigurationListsTheIdentifierMethodsAndSavesThePickedOne()
            Dim licence As New NLJournalLicence With {.LicenceCheck = New StandardLicenceCheck}
            Dim config As New Configuration.StandardExConfiguration()
            ' The settings are captured before anything changes, so Finally can put them back
            ' whether or not the assertions pass.
            Dim stored = config.GetLicenceSettings()
            Dim listed As New List(Of String)
            Dim ticked As New List(Of String)
            ' pick is declared before it is assigned so the lambda can refer to its own variable
            ' when removing itself from Application.Idle.
            Dim pick As EventHandler = Nothing
            pick = Sub()
                       ' Idle fires many times before the methods dialog opens. Until a visible
                       ' form named frmLicenceMethods exists, the handler returns and waits for
                       ' the next idle.
                       Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "frmLicenceMethods" AndAlso f.Visible)
                       If dialog Is Nothing Then Return
                       ' Unhooking first stops the clicks below from running the handler again on
                       ' later idle events.
                       RemoveHandler Application.Idle, pick
                       Dim methods = CType(dialog.Controls.Find("algorithmListBox", True).Single(), CheckedListBox)
                       listed.AddRange(methods.Items.Cast(Of String)())
                       ticked.AddRange(methods.CheckedItems.Cast(Of String)())
                       ' Index 3 is the fourth listed method, which the last assertion expects
                       ' saved as AlgorithmKey 3.
                       methods.SelectedIndex = 3
                       CType(dialog.Controls.Find("OKButton", True).Single(), Button).PerformClick()
                   End Sub
            Try
                ' Saving AlgorithmKey 0 first makes the dialog open with the first method ticked,
                ' as the assertion on ticked expects.
                config.SaveLicenceSettings(New Configuration.LicenceSettings With {.AlgorithmKey = 0})
                Using screen As New frmLic(licence, config)
                    AddHandler screen.Shown, Sub()
                                                 AddHandler Application.Idle, pick
                                                 ' The idle handler answers the dialog this click
                                                 ' opens; the screen closes once the click returns.
                                                 screen.LicenceConfiguration.PerformClick()
                                                 screen.Close()
                                             End Sub
                    screen.Display()
                End Using

                Assert.Equal({"Method A - I am using a desktop", "Method B - Only if instructed by Prilelia",
                              "Method C - Only if instructed by Prilelia", "Method D - I am using a laptop"}, listed)
                Assert.Equal({"Method A - I am using a desktop"}, ticked)
                ' The settings are read again, so the check sees what the dialog saved rather than
                ' a copy held in memory.
                Assert.Equal(3, config.GetLicenceSettings().AlgorithmKey)
            Finally
                config.SaveLicenceSettings(stored)
            End Try
        End Sub

    End Class

End Namespace
