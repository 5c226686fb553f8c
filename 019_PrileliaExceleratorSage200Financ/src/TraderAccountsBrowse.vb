' Gives the shared browse base a multi-select list of supplier or customer accounts. The trader
' type set at construction chooses the metadata for the available fields, and TraderAPI supplies
' the rows. TraderAPI and BrowseMetadataProvider must both be assigned before the base calls these
' overrides. EnumHelper builds the title from the trader type.
Imports System.Reflection
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.Excelerator.Sage200.Shared.Browse
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.BrowseMetadata

Namespace Prilelia.Excelerator.Sage200.Finance
Public Class TraderAccountsBrowse
    Inherits BrowseWithSelectedFieldsBase

    Public Property TraderAPI As ITraderAPI
    Public Property BrowseMetadataProvider As IBrowseMetadataProvider
    Public Property InactiveProducts As Boolean
    Dim _traderType As EnumTraderType

    Public Sub New(traderType As EnumTraderType)
        Me._traderType = traderType
        Me.IsMultiSelectionAllowed = True
    End Sub

    Protected Overrides Function GetAvailableFields() As IEnumerable(Of BrowseMetadata)
        Select Case _traderType
            Case EnumTraderType.Suppliers
                Return BrowseMetadataProvider.GetSupplierMetadata()

            Case EnumTraderType.Customers
                Return BrowseMetadataProvider.GetCustomerMetadata()

        End Select

        ' Trader types other than suppliers and customers get no field list.
        Return Nothing
    End Function

    Protected Overrides Function GetData(fields As IEnumerable(Of String)) As IEnumerable(Of IDictionary(Of String, String))
        ' InactiveProducts is set to True on every fetch, replacing any value a caller set before
        ' it is passed to the API.
        InactiveProducts = True
        Return ConvertToDictionary(TraderAPI.GetTradersByFields(InactiveProducts, fields))
    End Function

    Protected Overrides Function GetTitle() As String
        Return EnumHelper.GetDescription(_traderType)
    End Function

End Class

Public Module EnumHelper
    Public Function GetDescription(Of T)(value As T) As String
        ' Finds the enum member named by the value and reads its DescriptionAttribute. If there is
        ' none, the member's own name is returned.
        Dim descriptions = GetType(T).GetField(value.ToString).GetCustomAttributes(Of System.ComponentModel.DescriptionAttribute)()
        If descriptions.Count > 0 Then
            Return descriptions(0).Description
        End If
        Return value.ToString()
    End Function
End Module
End Namespace
