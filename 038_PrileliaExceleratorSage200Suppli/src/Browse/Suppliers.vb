' Shows a browse list of suppliers fetched from the supplier price list API. When a callback
' delegate is set, the selected rows go to it as a list of account references, together with a
' download flag, instead of through the base class copy. The flag is cleared after each callback,
' so it applies to one selection only.
Imports System.Collections.Generic
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Server.Types.PriceList
Imports Prilelia.Sage200.Finance.Types.PriceList
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.SupplierPriceList.Browse
    Public Class Suppliers : Inherits TraderAccountsBrowseBase(Of SupplierBrowseDTO)

        Public Property SupplierPriceListAPI As ISupplierPriceListAPI
        Public Property ExceleratorMethodInvoker As InvokeExceleratorMethod
        Public Property IsFromDownload As Boolean

        Public Delegate Sub InvokeExceleratorMethod(fromDownload As Boolean, supplierStockItemsFetchDTO As List(Of SupplierStockItemsFetchDTO))

        ''' <summary>
        ''' Left empty, so nothing is copied row by row.
        ''' </summary>
        Protected Overrides Sub CopyResults(useIndex As Int32, resultSet As SupplierBrowseDTO)
            
        End Sub

        Protected Overrides Sub InternalCopyResults()
            ' With no delegate assigned, the base class copy behaviour is used instead.
            If ExceleratorMethodInvoker Is Nothing Then
                MyBase.CopyResults()
                Exit Sub
            End If
            ' Each selected row becomes a fetch DTO carrying only its account reference; three
            ' selected suppliers give a three-item list.
            ExceleratorMethodInvoker.Invoke(IsFromDownload, (From f As SupplierBrowseDTO In ItemSource.SelectedData
                Select New SupplierStockItemsFetchDTO With {
                    .AccountReference = f.AccountReference
                }).ToList())

            ' Cleared so that a later selection not started by a download passes False.
            IsFromDownload = False
        End Sub

        Protected Overrides Function GetData() As IList(Of SupplierBrowseDTO)
            ' SupplierPriceListAPI must be set before data is loaded.
            Return SupplierPriceListAPI.GetSuppliers()
        End Function
    End Class
End Namespace
