Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.DTO.Base.Models
Imports Prilelia.DTO.Base.Attributes

Namespace Browse

    ''' <summary>
    ''' No member has the value 0, so an unset value of this type matches neither Credits nor
    ''' Debits.
    ''' </summary>
    Public Enum CreditsOrDebitsEnum
        Credits = 1
        Debits = 2
        ' Both kinds are asked for by setting both flags.
        Both = Credits Or Debits
        DebitsAndCredits = Both
        DebitsOnly = Debits
        ' The net transactions that tax settlement downloads: a flag of its own.
        NetTransQC = 4
    End Enum

    ''' <summary>
    ''' None is 0, which is the value an unset variable of this type holds.
    ''' </summary>
    Public Enum GetTransactionNominalAnalysisEnum
        None = 0
        All = 1
        ExcludeControl = 2

        ' The same choices under the names that the download code uses.
        DoNotGetNominalAnalysis = None
        ForceGetNominalAnalysis = All
        ForceGetNotControlAccountPostings = ExcludeControl
        WithoutControlAccount = ExcludeControl
    End Enum

End Namespace
