' Currency type browse that fetches its rows from the finance browse API and leaves columns,
' filtering and copying to the inherited range browse.
Imports Prilelia.IxleVo.Common.Types.Finance
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Namespace Browse
Public Class CurrencyType
    Inherits Prilelia.Excelerator.IxleVo.Browse.CE.CurrencyTypeToRange

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    Private _FinanceBrowseAPI As IFinanceBrowseAPI
#Region "Api to Client Methods"
    Public Property FinanceBrowseAPI As IFinanceBrowseAPI
        Get
            Return _FinanceBrowseAPI
        End Get
        Set(ByVal value As IFinanceBrowseAPI)
            _FinanceBrowseAPI = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' FinanceBrowseAPI must be set before data is requested; the returned list is passed through
    ''' unchanged.
    ''' </summary>
    Protected Overrides Function GetData() As System.Collections.Generic.IList(Of CurrencyTypeDTO)
        Return FinanceBrowseAPI.GetCurrencyTypes
    End Function

End Class ' CurrencyType
End Namespace
