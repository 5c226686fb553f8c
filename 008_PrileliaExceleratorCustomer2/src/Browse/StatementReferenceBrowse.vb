' Lets a user choose a customer account to act as the statement customer for a row. It works like
' the invoice reference browse but writes to a different field. Customer accounts come from
' FinanceBrowseAPI, and CopyResults writes the chosen AccountCode back.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Data
Imports System
Imports System.Collections.Generic

Namespace Browse
    Public Class StatementReferenceBrowse
        Inherits Prilelia.Excelerator.IxleVo.Browse.SL.CustomersBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' The constructor does not set this, so it must be assigned before GetData is called.
        ''' </summary>
        Public Property FinanceBrowseAPI As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi
        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As AccountDownloadDTO)
            ' The selector names StatementCustomer as the target, and the Object cast keeps the
            ' lambda's return type uniform. useIndex identifies the row being written.
            SpreadsheetIOAPI.PutValue(Of CustomerDTO)(useIndex, Function(x) CType(x.StatementCustomer, Object), resultSet.AccountCode)
        End Sub

        Protected Overrides Function GetData() As IList(Of AccountDownloadDTO)
            Return FinanceBrowseAPI.GetCustomers
        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of AccountDownloadDTO)) As System.Collections.IList

            Return Nothing
        End Function
    End Class
End Namespace
