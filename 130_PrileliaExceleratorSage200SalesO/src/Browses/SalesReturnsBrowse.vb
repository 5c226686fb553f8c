' Gives sales returns their own browse on top of the generic sales order browse, typed to return
' header and item DTOs. The five data, metadata, selection and settings dependencies go unchanged
' to the base class. This class only supplies the order type, caption and settings file name that
' the base reads.
Imports System.Collections.Generic
Imports Prilelia.Excelerator.Sage200.SalesOrder.Controls
Imports Prilelia.Excelerator.Sage200.SalesOrder.Wpf
Imports Prilelia.DTO.Base.Models
Imports Prilelia.DTO.Base.Fields
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Excelerator.Sage200.SalesOrder.MetaData
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Sage200.Finance.BaseBrowses

Namespace Prilelia.Excelerator.Sage200.SalesOrder.Browses
    Public Class SalesReturnsBrowse
        Inherits SalesOrderBrowse(Of ReturnDTO, ReturnItemDTO)

        Protected Overrides ReadOnly Property SettingsFileName As String
            Get
                ' IsDownload picks the download name or the browse name, and each gets
                ' FileNamePostFix appended. Download and browse modes therefore load and save
                ' separate settings.
                Return IIf(IsDownload, $"SalesReturnsSalesReturnsDownload{FileNamePostFix}", $"SalesReturnsSalesReturnsBrowse{FileNamePostFix}")
            End Get
        End Property

        Public Sub New(getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of BrowseMetadata)), getSelectedFunc As Func(Of OrderDataServiceArgs, List(Of OrderDTO)), settingsService As ISettingsService, optionsConfigurationProvider As IOptionsConfigurationProvider)
            MyBase.New(getDataFunc, metadataFunc, getSelectedFunc, settingsService, optionsConfigurationProvider)
        End Sub


        Protected Overrides ReadOnly Property SalesOrderType() As SalesOrderTypeEnum
            Get
                ' Tells the shared base which sales order type this browse lists.
                Return SalesOrderTypeEnum.Returns
            End Get
        End Property

        ''' <summary>
        ''' Fixed caption, never reassigned after initialisation.
        ''' </summary>
        Private _CaptionText As String = "Sales Returns"
        Protected Overrides ReadOnly Property CaptionText As String
            Get
                Return _CaptionText
            End Get
        End Property
    End Class
End Namespace
