Imports Prilelia.Lic.UI.Standard
Imports Prilelia.Lic.UI.Standard.Logic
Imports Xunit

Namespace LicUIStandard

    Public Class LicenceUiManagerBuilderTests

        <Fact>
        Public Sub AConfigWithoutTheSignInAddressIsRejected()
            ' The factory returns a UiConfig with nothing set, so the builder's check for a
            ' sign-in address throws before the manager is built.
            Dim rejected = Assert.Throws(Of ArgumentNullException)(Function() New LicenceUiManagerBuilder(Function(c) New UiConfig))

            ' ParamName names the missing config property, not the constructor argument.
            Assert.Equal("AuthUrl", rejected.ParamName)
        End Sub

    End Class

End Namespace
