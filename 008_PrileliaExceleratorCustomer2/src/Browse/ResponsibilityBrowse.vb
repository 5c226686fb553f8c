' Supplies responsibility codes for a code-and-description browse. It follows the same pattern as
' the other simple code browses: set a caption, then return the list from FinanceBrowseAPI.
Imports Prilelia.Excelerator.IxleVo.Finance.Browse
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports System
Imports System.Collections.Generic

Namespace Browse
    Public Class ResponsibilityBrowse
        Inherits SimpleCodeDescBrowsesBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' The caller must assign this before any data load, because the constructor leaves it as
        ''' Nothing.
        ''' </summary>
        Public Property FinanceBrowseAPI As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi

        Protected Overrides Function GetData() As System.Collections.Generic.IList(Of Prilelia.IxleVo.Finance.Types.CE.CECenacodeDTO)
            ' The caption is set as part of loading, so every fetch leaves the window titled for
            ' responsibilities.
            ItemSource.Caption = "Responsibility Browse"
            Return FinanceBrowseAPI.GetResponsibilities
        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As System.Collections.Generic.IList(Of Prilelia.IxleVo.Finance.Types.CE.CECenacodeDTO)) As System.Collections.IList
            Return Nothing
        End Function
    End Class
End Namespace
