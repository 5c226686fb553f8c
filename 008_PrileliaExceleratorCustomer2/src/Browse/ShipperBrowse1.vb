' Lets a user pick a supplier account as one of three shipper references on a customer row.
' ShipperBrowseBase holds the shared parts and fetches supplier accounts through FinanceBrowseAPI.
' ShipperBrowse1, ShipperBrowse2 and ShipperBrowse3 each override CopyResults only to choose which
' field receives the chosen account code: Shipper1, Shipper2 or Shipper3.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Data
Imports System
Imports System.Collections.Generic

Namespace Browse
    ''' <summary>
    ''' The class is MustInherit because it leaves CopyResults to its subclasses. Declaring the API
    ''' property and data loading here means all three shipper browses share them.
    ''' </summary>
    Public MustInherit Class ShipperBrowseBase
        Inherits Prilelia.Excelerator.IxleVo.Browse.PL.SuppliersBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        ''' <summary>
        ''' The property has the customer browse API type even though it serves suppliers. It must
        ''' be assigned before GetData runs.
        ''' </summary>
        Public Property FinanceBrowseAPI As Prilelia.IxleVo.Finance.Types.Customer.ICustomerBrowseApi

        Protected Overrides Function GetData() As IList(Of AccountDownloadDTO)
            Return FinanceBrowseAPI.GetSuppliers
        End Function

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of AccountDownloadDTO)) As System.Collections.IList
            Return Nothing
        End Function
    End Class
    Public Class ShipperBrowse1
        Inherits ShipperBrowseBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As AccountDownloadDTO)
            ' Writes the supplier's AccountCode into Shipper1. The Object cast lets the selector
            ' fit whatever type the field has.
            SpreadsheetIOAPI.PutValue(Of CustomerDTO)(lineIndex, Function(x) CType(x.Shipper1, Object), resultSet.AccountCode)
        End Sub
    End Class

    Public Class ShipperBrowse2
        Inherits ShipperBrowseBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As AccountDownloadDTO)

            ' Same write as ShipperBrowse1, but aimed at Shipper2.
            SpreadsheetIOAPI.PutValue(Of CustomerDTO)(lineIndex, Function(x) CType(x.Shipper2, Object), resultSet.AccountCode)
        End Sub
    End Class

    Public Class ShipperBrowse3
        Inherits ShipperBrowseBase

        Public Sub New(browseParams As IBrowseExceleratorBaseParams)
            MyBase.New(browseParams)
        End Sub

        Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As AccountDownloadDTO)

            ' Aimed at Shipper3. The data and filtering come unchanged from ShipperBrowseBase.
            SpreadsheetIOAPI.PutValue(Of CustomerDTO)(lineIndex, Function(x) CType(x.Shipper3, Object), resultSet.AccountCode)
        End Sub
    End Class


End Namespace
