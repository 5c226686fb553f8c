' Provides a VAT register browse. It loads registers from FinanceBrowseAPI and filters them by
' their Register field. Selection copying is inherited unchanged from VATRegisterBase.
Imports System.Collections.Generic
Imports Prilelia.Excelerator.IxleVo.Browse.CE
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE


Namespace Browse
Public Class VATRegister
    Inherits VATRegisterBase

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    Public Property FinanceBrowseAPI As IFinanceBrowseAPI

    Protected Overrides Function GetData() As System.Collections.Generic.IList(Of CeregsdDTO)
        Return FinanceBrowseAPI.GetVATRegisters()
    End Function


    Protected Overrides Function FilterRecord(value As String, checkValueInItems As System.Collections.Generic.IList(Of CeregsdDTO)) As System.Collections.IList
        ' The trimmed input is tested as a case-sensitive substring of Register, so "R" matches
        ' "R01" but not "r01".
        Return checkValueInItems.Where(Function(a) a.Register.Contains(value.Trim)).ToList

    End Function
End Class
End Namespace
