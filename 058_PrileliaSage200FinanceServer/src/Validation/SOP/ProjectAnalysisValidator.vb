' Applies project accounting details from a sales order item DTO to the Sage line it wraps, for
' standard, additional-charge and free-text lines. InternalValidate skips deleted or ignored
' items, dispatches on the line type and calls PopulateProjectAnalysis. That method builds a
' SOPOrderReturnLineCoordinator around the line and sets its project.
' PopulateProjectAnalysisAfter2013 then sets the revenue item and, when required, the cost item.
' Project and item lookups use data access objects resolved from InstancesManager unless a caller
' assigns them first, and standard item lines are confirmed only after the analysis succeeds.
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Sage.Accounting
Imports Sage.Accounting.OrderProcessing
Imports Sage.Accounting.ProjectCosting
Imports Sage.Accounting.ProjectCosting.Integration
Imports Sage.Accounting.SOP
Imports Prilelia.Sage200.Finance.Server.ProjectAccounting
Imports Sage.Accounting.ProjectCosting.Views
Imports Sage.Common
Imports Sage.Common.Data
Imports Sage.ObjectStore


Namespace Prilelia.Sage200.Finance.Server.Validation.SOP

    Public Class ProjectAnalysisValidator
        Inherits DTOValidatorBase(Of SalesOrderItemDTO)

        Private _projectCodeSDAO As Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectCodeSDAO

        Private _projectItemSDAO As Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectItemSDAO

        ''' <summary>
        ''' A caller may assign a data access object through the setter; otherwise the first read
        ''' resolves one by key and caches it.
        ''' </summary>
        Public Property ProjectCodeSDAO() As Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectCodeSDAO
            Get
                If (_projectCodeSDAO Is Nothing) Then
                    _projectCodeSDAO =
                        InstancesManager.Resolve(Of Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectCodeSDAO)(
                            "IProjectCodeSDAO")
                End If
                Return _projectCodeSDAO
            End Get
            Set(value As Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectCodeSDAO)
                _projectCodeSDAO = value
            End Set
        End Property

        Public Property ProjectItemSDAO() As Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectItemSDAO
            Get
                If (_projectItemSDAO Is Nothing) Then
                    _projectItemSDAO =
                        InstancesManager.Resolve(Of Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectItemSDAO)(
                            "IProjectItemSDAO")
                End If
                Return _projectItemSDAO
            End Get
            Set(value As Prilelia.Sage200.Finance.Server.ProjectAccounting.IProjectItemSDAO)
                _projectItemSDAO = value
            End Set
        End Property

        Protected Overrides Function InternalValidate(objectToValidate As SalesOrderItemDTO) As Boolean
            ' Deleted or ignored items pass without any project checks.
            If objectToValidate.IsDeleted OrElse objectToValidate.IsIgnored Then
                Return True
            End If
            Dim isValid As Boolean = True

            ' Set once, so every message added during this call carries the project code and item
            ' from ProjectAccountingDTO.
            Me.MessageParameters =
                New List(Of String)(
                    New String() {objectToValidate.ProjectAccountingDTO.ProjectCode, objectToValidate.ProjectAccountingDTO.ProjectItem})
            ' Any other line type leaves isValid True without touching the line.
            Select Case CType(objectToValidate.SageObject, SOPOrderReturnLine).LineType
                Case LineTypeEnum.StandardItem
                    Dim standardLine As SOPStandardItemLine = objectToValidate.SageObject
                    isValid = PopulateProjectAnalysis(standardLine, objectToValidate)
                    ' Only standard item lines are confirmed, and only when the analysis
                    ' succeeded.
                    If isValid Then
                        standardLine.Confirm()
                    End If
                Case LineTypeEnum.AdditionalCharge
                    Dim additionalLine As SOPAdditionalChargeLine = objectToValidate.SageObject
                    isValid = PopulateProjectAnalysis(additionalLine, objectToValidate)
                Case LineTypeEnum.FreeText
                    Dim freeTextLine As SOPFreeTextLine = objectToValidate.SageObject
                    isValid = PopulateProjectAnalysis(freeTextLine, objectToValidate)
            End Select

            Return isValid
        End Function

        ''' <summary>
        ''' A blank project code means the line passes untouched. Otherwise the project must exist,
        ''' and a cost-type line under PostCOSForSOP must name a cost item, before the revenue and
        ''' cost items are resolved. Each failure adds one message and returns False at once.
        ''' </summary>
        Private Function PopulateProjectAnalysis(ByVal standardLine As SOPOrderReturnLine, ByVal copyFrom As SalesOrderItemDTO) As Boolean
            If String.IsNullOrWhiteSpace(copyFrom.SupplierProjectAccountingDTO.ProjectCode) Then
                Return True
            End If
            ' The coordinator is built over a list holding only this line.
            Dim projectCoordinator As SOPOrderReturnLineCoordinator =
                    SOPOrderReturnLineCoordinatorFactory.Factory.CreateNew(New ArrayList From {standardLine})


            Dim project As PCProjectItem = ProjectCodeSDAO.GetProject(copyFrom.SupplierProjectAccountingDTO.ProjectCode)
            If project IsNot Nothing Then
                projectCoordinator.Project = project
            Else
                Me.AddMessage("InvalidProjectCode")
                Return False
            End If

            Dim setting As PersistentStockSetting = standardLine.SOPOrderReturn.StockLedger.Setting
            ' When cost of sales is posted for SOP, a cost-type line must supply a cost item.
            If projectCoordinator.IsLineCostType AndAlso setting.PostCOSForSOP AndAlso String.IsNullOrWhiteSpace(copyFrom.SupplierProjectAccountingDTO.CostItem) Then
                Me.AddMessage("ProjectItemRequired")
                Return False
            End If

            Return PopulateProjectAnalysisAfter2013(projectCoordinator, copyFrom, project)
        End Function

        Private Function PopulateRevenuItem(ByVal coordinator As SOPOrderReturnLineCoordinator, ByVal copyFrom As SalesOrderItemDTO, project As PCProjectItem) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' The revenue item is required whenever a project is set. The cost item is looked up only
        ''' for a cost-type line when the stock ledger posts cost of sales for SOP. This matches the
        ''' earlier ProjectItemRequired check, so CostItem is known to be non-blank by then.
        ''' </summary>
        Private Function PopulateProjectAnalysisAfter2013(ByVal coordinator As SOPOrderReturnLineCoordinator, ByVal copyFrom As SalesOrderItemDTO, project As PCProjectItem) As Boolean

            coordinator.RevenueProjectCostItem = GetRevenueItem(project, copyFrom.SupplierProjectAccountingDTO.RevenueItem)
            If coordinator.RevenueProjectCostItem Is Nothing Then
                Me.AddMessage("InvalidRevenueCode")
                Return False
            End If

            If coordinator.IsLineCostType AndAlso CType(coordinator.OrderReturnLine.SOPOrderReturn.StockLedger.Setting, PersistentStockSetting).PostCOSForSOP Then
                Dim item As PCProjectCostItem = ProjectItemSDAO.GetProjectItem(copyFrom.SupplierProjectAccountingDTO.ProjectCode, copyFrom.SupplierProjectAccountingDTO.CostItem)
                If item IsNot Nothing Then
                    coordinator.CostProjectCostItem = item
                Else
                    Me.AddMessage("InvalidProjectItem")
                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Scans the project's revenue cost and group item views for sales ledger integration. It
        ''' returns the first view whose Code equals revenueCode and whose PCProjectItemTypeID
        ''' equals key 2. It returns Nothing when none matches, which the caller reports as
        ''' InvalidRevenueCode.
        ''' </summary>
        Private Function GetRevenueItem(ByVal projectItem As PCProjectItem, ByVal revenueCode As String) As PCProjectCostItem
            Dim costAndGroups As New PCProjectCostAndGroupItemViews(projectItem, PCIntegrationOptionTypeEnum.SalesLedger, CostRevenueTypeEnum.Revenue)
            For Each itemView As PCProjectCostAndGroupItemView In costAndGroups
                If itemView.Code = revenueCode And itemView.PCProjectItemTypeID = CType(2L, DbKey) Then
                    Return itemView.ProjectItem
                End If
            Next
            Return Nothing
        End Function

    End Class

End Namespace
