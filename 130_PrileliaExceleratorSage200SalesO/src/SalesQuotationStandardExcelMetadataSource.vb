' Builds the Excel metadata for quotations. It starts from the base SOP metadata, adds opportunity
' fields and clears the type name map. It then binds the document number field to a quotation
' browse. The payment, sales order and order status range hooks are overridden empty, so those
' ranges are never added. OpportunityMetaData must be assigned before GetMetaData runs.
' GetOpportunityID reads an optional opportunity id from one sheet row.
Imports Prilelia.DTO.Base.Fields
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.Excelerator.Sage200.SalesOrder.Browses
Imports Prilelia.Excelerator.Sage200.SalesOrder.MetaData
Imports Prilelia.Excelerator.Sage200.SalesOrder.Wpf
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail


Namespace Prilelia.Excelerator.Sage200.SalesOrder
    Public Class SalesQuotationStandardExcelMetadataSource
        Inherits Finance.SOP.StandardExcelMetadataSource(Of QuotationBaseDTO, QuotationDTO, QuotationItemDTO)

        Private _OpportunityMetaData As OpportunityMetaData

        Public Property OpportunityMetaData As OpportunityMetaData
            Get
                Return _OpportunityMetaData
            End Get
            Set
                _OpportunityMetaData = Value
            End Set
        End Property
        Public Sub New()
            ' Goes through the overridable property, so the base sees "Quotation" as the header
            ' description prefix.
            HeaderDescriptionPreFix = "Quotation"
        End Sub

        Private _HeaderDescriptionPreFix As String
        Protected Overrides Property HeaderDescriptionPreFix As String
            Get
                Return _HeaderDescriptionPreFix
            End Get
            Set
                _HeaderDescriptionPreFix = Value
            End Set
        End Property

        Public Overrides Function GetMetaData() As ExcelBasicMetaData

            Dim metaData = MyBase.GetMetaData()
            ' Dereferences OpportunityMetaData, so an unset property throws NullReferenceException
            ' here.
            OpportunityMetaData.AddOpportunityMetaData(metaData, OrderHeader)
            metaData.TypeNameMap.Clear()
            ' The lambda is stored, not run, so a new quotations browse is created each time the
            ' field's browse is opened.
            metaData.MetaDataFields.[Item](Of QuotationDTO)(Function(s) s.DocumentNo).BrowseObjectFunc = Function() CreateSalesQuotationsBrowse()

            Return metaData
        End Function

        Protected Function GetOpportunityID(idx As Integer) As Integer
            Dim opportunityId As Integer

            ' Returns -1 when the sheet has no opportunity column or the cell is blank. A value
            ' such as "42" gives 42. Text like "4.2" or "abc" throws.
            If (SpreadsheetIOAPI.RangeGroupStatus.PropertyExists("QuotationDTO.OpportunityID")) Then
                Dim strID As String = CStr(SpreadsheetIOAPI.GetValue(idx, "QuotationDTO.OpportunityID"))

                If Not String.IsNullOrWhiteSpace(strID) Then
                    If Int32.TryParse(strID, opportunityId) Then
                        Return opportunityId
                    End If
                    Throw New Exception("Invalid opportunity id. Enter integer value.")
                End If
            End If

            Return -1
        End Function

        ''' <summary>
        ''' Left empty so quotations get no payment, sales order or order status ranges from the
        ''' base.
        ''' </summary>
        Protected Overrides Sub AddPaymentsRanges(metaData As ExcelBasicMetaData)
        End Sub

        Protected Overrides Sub AddSalesOrderRanges(metaData As ExcelBasicMetaDataList)
        End Sub

        Protected Overrides Sub AddOrderStatusRanges(metaData As ExcelBasicMetaData)
        End Sub
    End Class
End Namespace
