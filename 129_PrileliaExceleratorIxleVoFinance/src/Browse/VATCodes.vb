' Provides a VAT code browse over financial detail rows. GetData loads codes from
' FinanceBrowseAPI, FilterRecord keeps the codes that contain the trimmed input, and CopyResults
' writes the chosen code into the VATCode column of detail row useIndex.
Imports System.Collections.Generic
Imports Prilelia.Excelerator.IxleVo.Browse.CE
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Browse
Public Class VATCodes(Of TDetail As {FinancialTransDetailDTO})
    Inherits VATCodesBase

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub
        
    Public Property FinanceBrowseAPI As IFinanceBrowseAPI

    ''' <summary>
    ''' Only the VATCode column is written here, and MyBase.CopyResults is not invoked.
    ''' </summary>
    Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As VATCodeDTO)
        SpreadsheetIOAPI.PutValue(Of TDetail)(useIndex, Function(x) x.VATCode, resultSet.VatCode)
    End Sub
    
    Protected Overrides Function GetData() As IList(Of VATCodeDTO)
        Return Me.FinanceBrowseAPI.GetVATCodes()
    End Function

    Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of VATCodeDTO)) As IList
        ' This is a case-sensitive substring test, so "S" matches both "S1" and "ZS".
        Return checkValueInItems.Where(Function(c) c.VatCode.Contains(value.Trim)).ToList

    End Function

End Class
End Namespace
