' Nominal-code validation failures, each storing the full code under "Code" in Exception.Data.
' Cost-centre and account cases also store the failing part under "CostCentre" or "AccountCode".
' Messages are built with String.Format from that part, so a cost centre "C1" gives "Cost centre
' C1 not found". The Data entries hand callers the values directly without parsing text. Each
' subclass adds a key different from "Code", because Data.Add throws on a duplicate key.
Imports Prilelia.API.Framework.Exceptions

Namespace Exceptions

    Public Class NLCodeValidationException
        Inherits ServiceException

        Public Sub New(ByVal message As String, ByVal code As String)
            MyBase.New(message)
            ' Every derived class relies on this "Code" entry being present.
            MyBase.Data.Add("Code", code)
        End Sub
    End Class

    Public Class NLCodeCcNotFoundValidationException
        Inherits NLCodeValidationException

        Public Sub New(ByVal code As String, ByVal costCentre As String)
            ' The message names only the cost centre; the full code lives in Data.
            MyBase.New(String.Format("Cost centre {0} not found", costCentre), code)
            MyBase.Data.Add("CostCentre", costCentre)
        End Sub
    End Class

    Public Class NLCodeAcNotFoundValidationException
        Inherits NLCodeValidationException

        Public Sub New(ByVal code As String, ByVal accountCode As String)
            MyBase.New(String.Format("Account code {0} not found", accountCode), code)
            MyBase.Data.Add("AccountCode", accountCode)
        End Sub
    End Class

    Public Class NLCodeCcSuspendedValidationException
        Inherits NLCodeValidationException

        Public Sub New(ByVal code As String, ByVal costCentre As String)
            MyBase.New(String.Format("Cost centre {0} is suspended", costCentre), code)
            MyBase.Data.Add("CostCentre", costCentre)
        End Sub
    End Class

    Public Class NLCodePcSuspendedValidationException
        Inherits NLCodeValidationException

        Public Sub New(ByVal postingCode As String)
            ' The posting code is passed as the full code too, so "Code" and "PostingCode" hold
            ' the same value.
            MyBase.New(String.Format("Posting code {0} is suspended", postingCode), postingCode)
            MyBase.Data.Add("PostingCode", postingCode)
        End Sub
    End Class

    Public Class NLCodeCcNoCreateValidationException
        Inherits NLCodeValidationException

        Public Sub New(ByVal code As String, ByVal costCentre As String)
            MyBase.New(String.Format("Cannot create codes for cost centre {0}", costCentre), code)
            MyBase.Data.Add("CostCentre", costCentre)
        End Sub
    End Class

    Public Class NLCodeAcNoCreateValidationException
        Inherits NLCodeValidationException

        Public Sub New(ByVal code As String, ByVal accountCode As String)
            MyBase.New(String.Format("Cannot create codes for account code {0}", accountCode), code)
            MyBase.Data.Add("AccountCode", accountCode)
        End Sub
    End Class

    Public Class NLCodeAcSuspendedValidationException
        Inherits NLCodeValidationException

        Public Sub New(ByVal code As String, ByVal accountCode As String)
            MyBase.New(String.Format("Account code {0} is suspended", accountCode), code)
            MyBase.Data.Add("AccountCode", accountCode)
        End Sub
    End Class

    Public Class NLCodeNotFoundValidationException
        Inherits NLCodeValidationException

        Public Sub New(ByVal code As String)
            ' Fixed message with no formatting, so the code is found only under "Code".
            MyBase.New("Nominal code not found", code)
        End Sub
    End Class

    Public Class NLCodePRDirectNotAllowedException
        Inherits NLCodeValidationException

        Public Sub New(ByVal code As String)
            ' The message embeds the code, which is also stored under "Code".
            MyBase.New(String.Format("G/L Account {0} can only receive postings via project ledger", code), code)
        End Sub
    End Class

    Public Class NLCodeProjectPostNotAllowedException
        Inherits NLCodeValidationException

        Public Sub New(ByVal code As String)
            ' Same shape as the class above, with the opposite posting-route message.
            MyBase.New(String.Format("G/L Account {0} can only receive postings direct postings (not via project ledger)", code), code)
        End Sub
    End Class

End Namespace
