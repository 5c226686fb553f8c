' Currency code browse whose only own behaviour is to load its rows from the finance browse API;
' display and copying come from the inherited range browse.
Imports Prilelia.IxleVo.Common.Types.Contact
Imports Prilelia.IxleVo.Common.Types.Resources
Imports Prilelia.IxleVo.Common.Types.Finance
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Namespace Browse
Public Class CurrencyCode
    Inherits Prilelia.Excelerator.IxleVo.Browse.CE.CurrencyCodeToRange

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
    ''' Reads through the FinanceBrowseAPI property, which has no default, so the API must be
    ''' assigned before data is loaded or this call fails on a null reference.
    ''' </summary>
    Protected Overrides Function GetData() As System.Collections.Generic.IList(Of CurrencyCodeDTO)
        Return FinanceBrowseAPI.GetCurrencyCodes
    End Function

End Class ' CurrencyCode
End Namespace
