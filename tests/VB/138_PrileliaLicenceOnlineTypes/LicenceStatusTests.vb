Imports Prilelia.Licence.Online.Types
Imports Xunit

Namespace LicenceOnlineTypes

    Public Class LicenceStatusTests

        ' The licence check counts only Invalid as unlicensed, while the summarisers of each licence
        ' type report a failure as Error or Unlicensed: every failure must read as Invalid.
        <Fact>
        Public Sub EveryFailureIsInvalidAndEverySuccessIsOk()
            For Each failed In {LicenceStatus.Error, LicenceStatus.Unlicensed, LicenceStatus.NoLicence, LicenceStatus.LicenceError}
                Assert.Equal(LicenceStatus.Invalid, failed)
            Next
            Assert.Equal(LicenceStatus.Ok, LicenceStatus.Valid)
            Assert.Equal(LicenceStatus.Ok, LicenceStatus.Licensed)
            Assert.Equal(LicenceStatus.Warning, LicenceStatus.LicensedWithWarning)
            Assert.NotEqual(LicenceStatus.Invalid, LicenceStatus.Warning)
        End Sub

    End Class
End Namespace
