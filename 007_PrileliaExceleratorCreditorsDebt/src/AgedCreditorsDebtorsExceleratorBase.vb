Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.AgedCreditorsDebtors
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Finance.Types.SL.Debtors

''' <summary>
''' An aged report module: the download form picks the account range, the as-of date and the
''' period dates, and the report the API extracts (the outstanding items of those accounts, aged
''' into the periods) is put on the sheet in place of what was there. Nothing is saved.
''' </summary>
Public MustInherit Class AgedCreditorsDebtorsExceleratorBase(Of TDTO As BaseCreditorsDebtorsDTO, TList As BusinessListBase(Of TDTO), TBaseDTO As AgedCreditorsDebtorsMainBaseDTO(Of TDTO, TList), TAccountDTO As {New, AccountDownloadDTO})
    Inherits IxleVo.ExceleratorBase

    Public ReadOnly Property AgedDebtorsAPI As IAgedDebtorsAPI
    Public Property AgedDebtorsBrowseAPI As IAgedDebtorsBrowseAPI

    ''' <summary>The ledger, which names the accounts the form offers and the order of its period dates.</summary>
    Protected MustOverride ReadOnly Property ModuleType As ModuleType

    Public Sub New(agedDebtorAPI As IAgedDebtorsAPI)
        MyBase.New(agedDebtorAPI)
        _AgedDebtorsAPI = agedDebtorAPI
    End Sub

    Public Sub New(agedDebtorAPI As IAgedDebtorsAPI, agedDebtorsBrowseAPI As IAgedDebtorsBrowseAPI)
        Me.New(agedDebtorAPI)
        Me.AgedDebtorsBrowseAPI = agedDebtorsBrowseAPI
    End Sub

    ''' <summary>
    ''' Asks for the report's parameters and downloads it; a cancelled form leaves the sheet as it is.
    ''' </summary>
    Public Sub Download()
        If ValidateRanges().Any() Then Return
        Dim form As New DownloadForm()
        Dim parameters = form.ShowForm(Of TAccountDTO)(ModuleType, AgedDebtorsBrowseAPI)
        If form.OKSelected AndAlso parameters IsNot Nothing Then DownloadReport(parameters)
    End Sub

    ''' <summary>
    ''' Puts the report of the given parameters on the sheet: its dates at the top, an item a row.
    ''' Returns the number of items.
    ''' </summary>
    Public Function DownloadReport(parameters As AgedDebtorsParameters) As Integer
        Dim report = DirectCast(AgedDebtorsAPI.ExtractFromSage(parameters), TBaseDTO)
        SpreadsheetIOAPI.ClearAllRanges()
        SpreadsheetIOAPI.PutDTOToSheet(report)
        Return report.AgedItemList.Count
    End Function

    Protected Overrides Function SavedMessage(result As IMainBusinessObject) As String
        Return String.Empty
    End Function

End Class
