Namespace Licence
    ''' <summary>
    ''' A product is not licenced, or a licence or code is invalid. A help page, where given, is
    ''' carried in Data under "HelpPage", as the client's error display reads it.
    ''' </summary>
    Public Class LicenceException
        Inherits ApplicationException

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, helpPage As String)
            MyBase.New(message)
            Data.Add("HelpPage", helpPage)
        End Sub
    End Class
End Namespace
