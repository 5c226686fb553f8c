' Supplies the department browse for ledger invoice entry. GetData takes the department list from
' LedgerInvoiceAPI, which must be assigned first. CopyResults passes the picked code and row index
' to SpreadsheetIOAPI.PutValue, with a selector that targets the detail's
' NominalAccountDTO.Department.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Excelerator.Sage200.Browses.NL

Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Ledger
    ''' <summary>
    ''' Used for departments that exist on nominal accounts
    ''' </summary>
    Public Class Departments(Of TDetail As LedgerDetailDTO, THeader As LedgerDTO)
        Inherits Prilelia.Excelerator.Sage200.Browses.NL.Departments
#Region "Properties"
        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As CodeAndNameDTO)
            SpreadsheetIOAPI.PutValue(useIndex, Function(x As TDetail) x.NominalAccountDTO.Department, resultSet.Code)
        End Sub
        ''' <summary>
        ''' GetData dereferences this directly, so it must be set before any data is requested.
        ''' </summary>
        Public Property LedgerInvoiceAPI As ILedgerInvoiceAPI(Of THeader)
#End Region
        ''' <summary>
        ''' Added specifically for the Invoice toolbar
        ''' </summary>
        Protected Overloads Overrides Function GetData() As System.Collections.Generic.IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
            Return LedgerInvoiceAPI.GetDepartments
        End Function
    End Class
End Namespace
