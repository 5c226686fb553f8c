' Supplies the list of language codes for a code-and-description browse. It fetches the list
' through FinanceBrowseAPI, which must be assigned before data is requested.
Imports Prilelia.Excelerator.IxleVo.Finance.Browse
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports System
Imports System.Collections.Generic
Imports System.Linq

Namespace Browse
    Public Class LanguageBrowse
        Inherits SimpleCodeDescBrowsesBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Public Property FinanceBrowseAPI As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi

        Protected Overrides Function GetData() As System.Collections.Generic.IList(Of Prilelia.IxleVo.Finance.Types.CE.CECenacodeDTO)
            ' The caption is set during each data fetch rather than at construction, so it is in
            ' place whenever the list loads.
            ItemSource.Caption = "Language Browse"
            ' ToList copies the languages into a new List, which gives the base class the IList it
            ' expects.
            Return FinanceBrowseAPI.GetLanguages.ToList
        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As System.Collections.Generic.IList(Of Prilelia.IxleVo.Finance.Types.CE.CECenacodeDTO)) As System.Collections.IList
            Return Nothing
        End Function
    End Class
End Namespace
