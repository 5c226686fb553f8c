' Posting-code validation exceptions. The base records a code under "ExpRev", and each subclass
' passes an empty string for it and adds its own key, also empty. Only the message and the key
' name tell them apart.
Imports Prilelia.API.Framework.Exceptions

Namespace Exceptions
    Public Class PostCodeValidatorException
        Inherits ServiceException

        Public Sub New(ByVal message As String, ByVal code As String)
            MyBase.New(message)
            MyBase.Data.Add("ExpRev", code)
        End Sub
    End Class

    Public Class PostCodeNotSetValidationException
        Inherits PostCodeValidatorException

        Public Sub New(ByVal message As String)
            ' Both "ExpRev" and "Code" end up as empty strings.
            MyBase.New(message, "")
            MyBase.Data.Add("Code", "")
        End Sub
    End Class

    Public Class InvalidAccountCodeValidationException
        Inherits PostCodeValidatorException

        Public Sub New(ByVal message As String)
            MyBase.New(message, "")
            ' The key name alone marks this as an account-code failure.
            MyBase.Data.Add("AccountCode", "")
        End Sub
    End Class

    Public Class InvalidPostingCodeValidationException
        Inherits PostCodeValidatorException

        Public Sub New(ByVal message As String)
            MyBase.New(message, "")
            MyBase.Data.Add("PostCode", "")
        End Sub
    End Class

End Namespace
