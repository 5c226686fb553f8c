' Builds a transport mode browse on the generic code/description browse. The abstract base gives
' FilterRecord no filtering, and the concrete class sets the caption and loads the modes from
' FinanceBrowseAPI.
Imports System.Collections.Generic
Imports Prilelia.Excelerator.IxleVo.Browse.Generic
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Browse
Public MustInherit Class TransportModeBrowseBase
    Inherits SimpleCodeDescBrowsesBase

    Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub


    ''' <summary>
    ''' Returns Nothing for every value, so this browse produces no filtered list of its own.
    ''' </summary>
    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of CECenacodeDTO)) As IList
        Return Nothing
    End Function

End Class

Public Class TransportModeBrowse
    Inherits TransportModeBrowseBase

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    Public Property FinanceBrowseAPI As IFinanceBrowseAPI

    Protected Overrides Function GetData() As IList(Of CECenacodeDTO)
        ' The caption is set on each load, before the fetch, so it holds even if the fetch throws.
        Me.ItemSource.Caption = "Transport Mode Browse"
        Return Me.FinanceBrowseAPI.GetModeOfTransports()
    End Function

End Class
End Namespace
