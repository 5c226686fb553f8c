' VAT code exceptions. Two of them keep the offending code under "VATCode" in Exception.Data,
' while VATCodeMissingException carries only its fixed message.
Imports Prilelia.API.Framework.Exceptions

Namespace Exceptions
    Public Class VATCodeNotFoundException
        Inherits ServiceException

        Public Sub New(ByVal code As String)
            MyBase.New("VAT Code not found")
            MyBase.Data.Add("VATCode", code)
        End Sub
    End Class

    Public Class InvalidLedgerIndicatorValidationException
        Inherits ServiceException

        Public Sub New(ByVal message As String, ByVal code As String)
            MyBase.New(message)
            MyBase.Data.Add("VATCode", code)
        End Sub
    End Class

    Public Class VATCodeMissingException
        Inherits ServiceException

        Public Sub New()
            MyBase.New("VAT Code missing")
        End Sub
    End Class

End Namespace
