' Provides a VAT type browse. It sets its caption and then returns the VAT types from
' FinanceBrowseAPI, while filtering comes from VATTypeBrowseBase.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.Excelerator.IxleVo.Browse.Generic

Namespace Browse
Public Class VATTypeBrowse
    Inherits VATTypeBrowseBase

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub


    Public Property FinanceBrowseAPI As IFinanceBrowseAPI

    Protected Overrides Function GetData() As IList(Of CECenacodeDTO)
        Me.ItemSource.Caption = "VAT Type Browse"
        ' ToList copies the returned sequence into a new list to satisfy the IList result.
        Return FinanceBrowseAPI.GetVATType().ToList
    End Function

End Class

End Namespace
