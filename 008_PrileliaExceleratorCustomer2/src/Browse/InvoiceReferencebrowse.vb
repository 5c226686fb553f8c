' Lets a user pick a customer account and writes its account code into the invoice-customer field
' of a customer row in the spreadsheet. GetData gets the account list from FinanceBrowseAPI, and
' CopyResults writes the chosen record back.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Data
Imports System
Imports System.Collections.Generic

Namespace Browse
    Public Class InvoiceReferenceBrowse
        Inherits Prilelia.Excelerator.IxleVo.Browse.SL.CustomersBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' The constructor does not set this property and it has no default, so a caller must
        ''' assign it before GetData runs.
        ''' </summary>
        Public Property FinanceBrowseAPI As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi

        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As AccountDownloadDTO)
            ' The selector names InvoiceCustomer as the target. The Object cast gives the lambda
            ' one return type whatever the member's own type is. Only the AccountCode of the
            ' chosen record is written.
            SpreadsheetIOAPI.PutValue(Of CustomerDTO)(useIndex, Function(x) CType(x.InvoiceCustomer, Object), resultSet.AccountCode)
        End Sub

        Protected Overrides Function GetData() As IList(Of AccountDownloadDTO)
            Return FinanceBrowseAPI.GetCustomers
        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of AccountDownloadDTO)) As System.Collections.IList
            Return Nothing
        End Function

    End Class
End Namespace
