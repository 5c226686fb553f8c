Imports com.softwarekey.Client.Licensing
Imports Prilelia.Licence
Imports Xunit

Namespace LicenceFile

    ''' <summary>
    ''' Activation codes for the older licence file.
    ''' </summary>
    Public Class LicenceActivationTests

        ''' <summary>
        ''' Where the program keeps the licence; here it keeps nothing and counts the saves.
        ''' </summary>
        Private Class LicenceFile
            Implements ILicenceStore
            ''' <summary>
            ''' Counts SaveLicence calls, so a test can show that a refused code never reaches the
            ''' store.
            ''' </summary>
            Public Saves As Integer
            ''' <summary>
            ''' Leaves the licence untouched, so the service starts with nothing stored.
            ''' </summary>
            Public Sub GetLicence(licence As WritableLicense) Implements ILicenceStore.GetLicence
            End Sub
            Public Sub SaveLicence(licence As WritableLicense) Implements ILicenceStore.SaveLicence
                Saves += 1
            End Sub
            Public ReadOnly Property LicenceStoreType As LicenceStoreType Implements ILicenceStore.LicenceStoreType
        End Class

        <Fact>
        Public Sub AMadeUpActivationCodeIsRefusedAndNotSaved()
            Dim file As New LicenceFile
            Dim service As New LicenceActivationService With {.LicenceStore = file}
            Dim madeUp = "<PrileliaActivation>made up</PrileliaActivation>"

            ' Both ValidateActivationCode and OverwriteLicence refuse the made-up code with the
            ' same message.
            Dim refused = Assert.Throws(Of Exception)(Sub() service.ValidateActivationCode(madeUp))
            Assert.Equal("Please enter an activation code given to you by Prilelia Limited.", refused.Message)

            refused = Assert.Throws(Of Exception)(Sub() service.OverwriteLicence(madeUp))
            Assert.Equal("Please enter an activation code given to you by Prilelia Limited.", refused.Message)
            ' No save happened, and the service still reports no user after both refusals.
            Assert.Equal(0, file.Saves)
            Assert.Null(service.GetUser())
        End Sub

    End Class

End Namespace
