' Binds the aged creditors/debtors Excelerator base to debtor types. It passes the debtor API, and
' optionally a browse API, straight to the base constructor, and identifies itself as the DR
' module named AgedDebtorExcelerator.
Imports Prilelia.Excelerator.UI
Imports Prilelia.IxleVo.Finance.Types.PL.Creditors
Imports Prilelia.IxleVo.Finance.Types.SL.Debtors
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.Wpf
Imports Prilelia.IxleVo.Finance.Types.AgedCreditorsDebtors
Imports Prilelia.IxleVo.Finance.Types.Account

Public Class DebtorsExcelerator
    Inherits AgedCreditorsDebtorsExceleratorBase(Of AgedDebtorsDTO, AgedDebtorsList, AgedDebtorsBaseDTO, AccountDownloadDTO)

    Public Property parameters As AgedDebtorsParameters

    Public Sub New(agedDebtorAPI As IAgedDebtorsAPI)
        MyBase.New(agedDebtorAPI)
    End Sub

    Public Sub New(agedDebtorAPI As IAgedDebtorsAPI, agedDebtorsBrowseAPI As IAgedDebtorsBrowseAPI)
        MyBase.New(agedDebtorAPI, agedDebtorsBrowseAPI)
    End Sub

    ''' <summary>
    ''' DR is the debtor member of ModuleType, and CR is the only other member.
    ''' </summary>
    Protected Overrides ReadOnly Property ModuleType As ModuleType
        Get
            Return ModuleType.DR
        End Get
    End Property


    Protected Overrides ReadOnly Property ProgramName As String
        Get
            Return "AgedDebtorExcelerator"
        End Get
    End Property

End Class
