' Defines the purchase invoice supplier lookup, which tells the base suppliers browse which
' invoice spreadsheet ranges take which supplier columns. The constructor hands its delegates and
' settings service to the base under the key "PLSuppliers". The mapping property builds a new
' dictionary on every read.
Imports System.Collections.Generic

Imports Prilelia.Excelerator.Browses
Imports Prilelia.DTO.Base.Browses
Imports System
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Excelerator
Imports Prilelia.Excelerator.Sage200.Finance.Browses.Ledger
Imports Prilelia.Excelerator.Sage200.Finance.Browses

Namespace Prilelia.Excelerator.Sage200.PLInvoice.Browse
Public Class PLSupplierBrowse
    Inherits SuppliersBrowse

    Public Sub New(ByVal getDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, System.Collections.Generic.List(Of Object)), ByVal metadataFunc As System.Func(Of System.Collections.Generic.IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)), ByVal settingsService As DTO.Base.Interfaces.ISettingsService)
        MyBase.New(getDataFunc, metadataFunc, getDataFunc, settingsService, "PLSuppliers")
    End Sub
    ''' <summary>
    ''' adds the suppliers, adds details too
    ''' </summary>
    Protected Overrides ReadOnly Property RangesAndFieldsToPopulate() As System.Collections.Generic.Dictionary(Of String, String)
        Get
            ' Each read builds a new dictionary, so callers never share one mapping instance.
            Dim rangesAndFields As New Dictionary(Of String, String)

            ' Keys are full PLInvoiceDTO property paths and values are supplier schema column
            ' names; these four header fields come first.
            rangesAndFields.Add(Utils.GetFullPropertyName(Of PLInvoiceDTO)(Function(x) x.AccountReference), BrowseSchema.SupplierSchema.Reference)
            rangesAndFields.Add(Utils.GetFullPropertyName(Of PLInvoiceDTO)(Function(x) x.ShortName), BrowseSchema.SupplierSchema.ShortName)
            rangesAndFields.Add(Utils.GetFullPropertyName(Of PLInvoiceDTO)(Function(x) x.Name), BrowseSchema.SupplierSchema.Name)
            rangesAndFields.Add(Utils.GetFullPropertyName(Of PLInvoiceDTO)(Function(x) x.PostCode), BrowseSchema.TradersSchema.PostCode)

            ' Trader-to-ledger view mappings follow the fixed entries, and Dictionary.Add throws
            ' ArgumentException if any of their keys repeats an earlier key.
            For Each kvp In (New TraderToLedgerMappings(Of PLInvoiceDTO, PLInvoiceDetailDTO).GetTradersViewMappings())
                rangesAndFields.Add(kvp.Key, kvp.Value)
            Next

            Return rangesAndFields
        End Get
    End Property

End Class
End Namespace
