' Lets a PrileliaLicenceException be built from a LicenceError, whose error string follows a fixed
' prefix in the message.
Imports Prilelia.API.Types.Licence

Namespace Exceptions
    Partial Public Class PrileliaLicenceException
        Public Sub New(ByVal licenceError As LicenceError)
            MyBase.New("Product not licenced:" & licenceError.ErrorString)
        End Sub
    End Class
End Namespace
