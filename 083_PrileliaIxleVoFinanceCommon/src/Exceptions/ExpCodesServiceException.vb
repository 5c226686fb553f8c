' Validation exceptions for expense/revenue codes and for job and expense codes, all derived from
' ServiceException. The ExpRev family stores the offending code in Exception.Data under "ExpRev",
' so handlers can read it without parsing the message. The last three classes carry only a
' message.
Imports Prilelia.API.Framework.Exceptions

Namespace Exceptions
    Public Class ExpRevCodeValidationException
        Inherits ServiceException

        Public Sub New(ByVal message As String, ByVal code As String)
            MyBase.New(message)
            ' Data.Add throws if the key already exists, so subclasses must not add "ExpRev" a
            ' second time.
            MyBase.Data.Add("ExpRev", code)
        End Sub
    End Class

    Public Class ExpRevCodeMissingValidationException
        Inherits ExpRevCodeValidationException

        Public Sub New(ByVal exprev As String)
            ' Fixed message; the missing code reaches callers only through the "ExpRev" entry.
            MyBase.New("Expense code not found", exprev)
        End Sub
    End Class

    Public Class ExpRevCodeBadLengthValidationException
        Inherits ExpRevCodeValidationException

        Public Sub New(ByVal message As String, ByVal exprev As String)
            MyBase.New(message, exprev)
        End Sub
    End Class

    Public Class ExpRevCodeInvalidPeriodValidationException
        Inherits ExpRevCodeValidationException

        Public Sub New(ByVal message As String, ByVal exprev As String)
            MyBase.New(message, exprev)
            ' The indexer overwrites the entry the base already added; a second Add here would
            ' throw on the duplicate key.
            MyBase.Data("ExpRev") = exprev
        End Sub
    End Class

    Public Class InvalidJobCodeValidationException
        Inherits ServiceException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class InvalidExpenseCodeValidationException
        Inherits ServiceException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class InvalidExpenseCodeInvalidTypeValidationException
        Inherits ServiceException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
