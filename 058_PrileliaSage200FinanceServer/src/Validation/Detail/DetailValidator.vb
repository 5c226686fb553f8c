' Checks a purchase order detail DTO and copies its values onto the matching Sage order line,
' reporting problems as messages rather than stopping at the first one. InternalValidate picks a
' population routine by the line's type. Standard, free text and additional charge lines share
' helpers for tax code, unit price and discount, nominal specification and project analysis, and
' comment lines only set their visibility flag. Lookups go through data-access objects that are
' resolved lazily from the instances manager and cached per validator. GetInstance hands out one
' shared validator, so those cached objects are shared by every caller.
Option Strict On
Option Explicit On

Imports Prilelia.Sage200.Finance.Server.POP
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail
Imports Sage.Accounting
Imports Sage.Accounting.POP
Imports Sage.Accounting.Common
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.ProjectAccounting
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder

Namespace Prilelia.Sage200.Finance.Server.Validation.Detail

    Public Class DetailValidator
        Inherits Sage200.Server.Validation.DTOValidatorBase(Of PurchaseOrderDetailDTO)

        ''' <summary>
        ''' Each data-access field stays Nothing until its property is first read, then holds the
        ''' resolved instance for the life of this validator.
        ''' </summary>
        Private _purchaseOrderSDAO As IPurchaseOrderSDAO
        Private _taxSDAO As TaxCodesAndTypesSDAO
        Private _projectCodeSDAO As IProjectCodeSDAO
        Private _projectItemSDAO As IProjectItemSDAO

        ''' <summary>
        ''' Holds the single validator returned by GetInstance. It is created on the first access
        ''' and reused after that.
        ''' </summary>
        Private Shared _instance As API.Common.Validation.IDTOValidator

        ''' <summary>
        ''' The constructor does nothing, so the data-access objects can be set through their
        ''' properties before first use instead of being resolved.
        ''' </summary>
        Public Sub New()
        End Sub

#Region "SDAO's"

        Public Property PurchaseOrderSDAO As IPurchaseOrderSDAO
            Get
                ' The first read resolves the object by name from the instances manager. Later
                ' reads return the cached one, as does any value assigned through the setter.
                If _purchaseOrderSDAO Is Nothing Then
                    _purchaseOrderSDAO = Sage200.Server.InstancesManager.Resolve(Of IPurchaseOrderSDAO)("IPurchaseOrderSDAO")
                End If
                Return _purchaseOrderSDAO
            End Get
            Set(value As IPurchaseOrderSDAO)
                _purchaseOrderSDAO = value
            End Set
        End Property

        Private ReadOnly Property TaxAndTypeCodesSDAO As TaxCodesAndTypesSDAO
            Get
                ' Works like the other lookups but has no setter, so the tax data-access object is
                ' always resolved from the instances manager.
                If _taxSDAO Is Nothing Then
                    _taxSDAO = Sage200.Server.InstancesManager.Resolve(Of TaxCodesAndTypesSDAO)("TaxCodesAndTypesSDAO")
                End If
                Return _taxSDAO
            End Get
        End Property

        Public Property ProjectCodeSDAO As IProjectCodeSDAO
            Get
                If _projectCodeSDAO Is Nothing Then
                    _projectCodeSDAO = Sage200.Server.InstancesManager.Resolve(Of IProjectCodeSDAO)("IProjectCodeSDAO")
                End If
                Return _projectCodeSDAO
            End Get
            Set(value As IProjectCodeSDAO)
                _projectCodeSDAO = value
            End Set
        End Property

        Public Property ProjectItemSDAO As IProjectItemSDAO
            Get
                If _projectItemSDAO Is Nothing Then
                    _projectItemSDAO = Sage200.Server.InstancesManager.Resolve(Of IProjectItemSDAO)("IProjectItemSDAO")
                End If
                Return _projectItemSDAO
            End Get
            Set(value As IProjectItemSDAO)
                _projectItemSDAO = value
            End Set
        End Property

#End Region

        Public Shared ReadOnly Property GetInstance As API.Common.Validation.IDTOValidator
            Get
                ' Every caller of GetInstance gets the same object, so its cached data-access
                ' objects and any values set on them are shared.
                If _instance Is Nothing Then
                    _instance = New DetailValidator()
                End If
                Return _instance
            End Get
        End Property

        ''' <summary>
        ''' Returns True when the line was populated without errors. Each population step adds its
        ''' own messages, and later steps still run after an earlier one fails.
        ''' </summary>
        Protected Overrides Function InternalValidate(ByVal objectToValidate As PurchaseOrderDetailDTO) As Boolean

            'do not perform any validation if:
            ' - the sage object is flagged as deleted
            ' - the DTO has been marked as ignored (set when an attempt to process a DTO with failed parent validation is attempted)
            If (objectToValidate.IsDeleted OrElse objectToValidate.IsIgnored) Then

                ' Deleted and ignored lines skip all population, including the spare fields, and
                ' count as valid.
                Return True

            End If

            Dim valid As Boolean = True

            ' This check sits outside the Try, so the plain Exception always reaches the caller
            ' and is never turned into a validation message.
            If objectToValidate.SageObject Is Nothing Then

                Throw New Exception("Sage Object not set")

            End If

            Try

                ' These values become the default message parameters for any message added while
                ' populating the line. PopulateTaxCode may replace them for its mismatch message.
                MessageParameters = New List(Of String) From {objectToValidate.Code, objectToValidate.unit, objectToValidate.TaxCode, objectToValidate.ProjectAccountingDTO.ProjectCode, objectToValidate.ProjectAccountingDTO.ProjectItem}

                ' Each cast assumes the Sage line object matches its LineType. Any other line type
                ' leaves valid as True and only the spare fields are copied.
                Select Case DirectCast(objectToValidate.SageObject, POPOrderReturnLine).LineType

                    Case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeStandard

                        valid = PopulateStandardLine(DirectCast(objectToValidate.SageObject, POPStandardItemLine), objectToValidate, DirectCast(objectToValidate.OrderDTO.SageObject, POPOrderReturn))

                    Case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeCharge

                        valid = PopulateAdditionalChargesLine(DirectCast(objectToValidate.OrderDTO.SageObject, POPOrderReturn), DirectCast(objectToValidate.SageObject, POPAdditionalChargeLine), objectToValidate)

                    Case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeFreeText

                        valid = PopulateFreeTextLine(DirectCast(objectToValidate.SageObject, POPFreeTextLine), objectToValidate, DirectCast(objectToValidate.OrderDTO.SageObject, POPOrderReturn))

                    Case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeComment

                        valid = PopulateCommentLine(DirectCast(objectToValidate.SageObject, POPCommentLine), objectToValidate)

                End Select

                Dim popOrderReturn = DirectCast(objectToValidate.OrderDTO.SageObject, POPOrderReturn)

                ' Spare fields are copied for every line type, even when the type-specific
                ' population failed.
                PopulateSpares(objectToValidate, DirectCast(objectToValidate.SageObject, POPOrderReturnLine))

                Return valid

            Catch ex As Sage.Accounting.Exceptions.SageAccountingException

                ' Sage business-rule failures become a validation message and a False result. Any
                ' other exception is rethrown unchanged.
                AddMessage(ex.Message)
                Return False

            Catch ex As Exception

                    Throw

            End Try


        End Function

        ''' <summary>
        ''' Runs each step even after a failure so that every problem gets a message. The line
        ''' values are recalculated only when all steps succeed.
        ''' </summary>
        Private Function PopulateStandardLine(ByVal standardLine As POPStandardItemLine, ByVal copyFrom As PurchaseOrderDetailDTO, popOrder As POPOrderReturn) As Boolean
            Dim valid As Boolean = True

            If Not PopulateTaxCode(standardLine, copyFrom) Then
                valid = False
            End If

            If Not PopulateUnitPriceAndDiscount(popOrder, False, standardLine, copyFrom) Then
                valid = False
            End If

            ' The warehouse item is only assigned when a warehouse code is present. The DTO's
            ' WarehouseItem is cast straight to a Sage warehouse item.
            If Not String.IsNullOrWhiteSpace(copyFrom.Warehouse) Then
                standardLine.WarehouseItem = DirectCast(copyFrom.WarehouseItem, Sage.Accounting.Stock.WarehouseItem)
            End If

            If copyFrom.RequestDeliveryDate.HasValue Then
                ' Only the date part is kept, so any time of day in the requested delivery date is
                ' dropped.
                standardLine.RequestedDeliveryDate = copyFrom.RequestDeliveryDate.Value.Date
            End If

            If Not SetNominalSpecification(copyFrom, standardLine) Then
                valid = False
            End If
            If Not PopulateProjectAnalysis(standardLine, copyFrom) Then
                valid = False
            End If

            ' Landed costs apply only when the DTO names a type and the item's product group uses
            ' landed costs. Only in that case is standardLine.Item.ProductGroup read.
            If Not String.IsNullOrWhiteSpace(copyFrom.LandedCostType) AndAlso standardLine.Item.ProductGroup.UseLandedCosts Then

                Dim lct As Sage.Accounting.Stock.LandedCostsTypeEnum

                ' The type must first be known to the data-access object. It is then parsed with
                ' an "Enum" prefix, ignoring case, so a known type is matched to the enum member
                ' of that name. If parsing fails, no landed cost type is set and no message is
                ' added.
                If PurchaseOrderSDAO.FindLandedCostType(copyFrom.LandedCostType) Then
                    If System.Enum.TryParse("Enum" & copyFrom.LandedCostType, True, lct) Then
                        If lct <> standardLine.LandedCostsType.LandedCostsType Then
                            standardLine.LandedCostsValueTerms.LandedCostsType = lct
                        End If
                    End If
                Else
                    Me.AddMessage("InvalidLandedCostType")
                    valid = False
                End If
                ' The landed cost value is copied whenever the landed cost block runs, even if the
                ' type was rejected.
                If copyFrom.LandedCostValue.HasValue Then
                    standardLine.LandedCostsValue = copyFrom.LandedCostValue.Value
                End If
            End If

            If valid Then
                'recalculate
                standardLine.RecalculateValues()
            End If

            Return valid
        End Function

        ''' <summary>
        ''' Returns True without changes when no project code is given. With a project code, both a
        ''' valid project and a valid cost item within it are required.
        ''' </summary>
        Private Function PopulateProjectAnalysis(ByVal popline As POPOrderReturnLine, ByVal copyFrom As PurchaseOrderDetailDTO) As Boolean
            If String.IsNullOrWhiteSpace(copyFrom.ProjectAccountingDTO.ProjectCode) Then

                Return True

            End If

            ' The coordinator factory takes a list of lines, so the single line is wrapped in a
            ' one-item list.
            Dim lines As New ArrayList

            lines.Add(popline)

            Dim coordinator = Sage.Accounting.ProjectCosting.Integration.POPOrderLineCoordinatorFactory.Factory.CreateNew(lines)

            Dim projectItem = ProjectCodeSDAO.GetProject(copyFrom.ProjectAccountingDTO.ProjectCode)

            If Not projectItem Is Nothing Then

                ' The project is set on the coordinator before the cost item, and the item lookup
                ' uses both the project code and the item code.
                coordinator.Project = DirectCast(projectItem, Sage.Accounting.ProjectCosting.PCProject)

            Else

                Me.AddMessage("InvalidProjectCode")
                Return False

            End If

            If String.IsNullOrWhiteSpace(copyFrom.ProjectAccountingDTO.ProjectItem) Then

                Me.AddMessage("ProjectItemRequired")
                Return False

            Else

                Dim pcCostItem = ProjectItemSDAO.GetProjectItem(copyFrom.ProjectAccountingDTO.ProjectCode, copyFrom.ProjectAccountingDTO.ProjectItem)

                If pcCostItem IsNot Nothing Then

                    coordinator.ProjectCostItem = pcCostItem

                Else

                    Me.AddMessage("InvalidProjectItem")
                    Return False

                End If

                Return True

            End If

        End Function

        ''' <summary>
        ''' Additional charge lines get no discount or unit price from the shared helper, because
        ''' isAdditionalLine is True. The DTO's unit price becomes the charge value instead. No
        ''' recalculation is run for this line type.
        ''' </summary>
        Private Function PopulateAdditionalChargesLine(ByVal popOrder As POPOrderReturn, ByVal additionalCharge As POPAdditionalChargeLine, ByVal copyFrom As PurchaseOrderDetailDTO) As Boolean

            Dim valid As Boolean = True

            If Not PopulateUnitPriceAndDiscount(popOrder, True, additionalCharge, copyFrom) Then
                valid = False
            End If

            If copyFrom.UnitPrice.HasValue Then
                additionalCharge.ChargeValue = copyFrom.UnitPrice.Value
            End If

            If Not PopulateTaxCode(additionalCharge, copyFrom) Then
                valid = False
            End If

            If Not SetNominalSpecification(copyFrom, additionalCharge) Then
                valid = False
            End If
            If Not PopulateProjectAnalysis(additionalCharge, copyFrom) Then
                valid = False
            End If


            Return valid
        End Function

        ''' <summary>
        ''' Works like the standard line path but without warehouse or landed cost handling. It also
        ''' sets the confirmation type from the value the data-access object finds for the DTO text.
        ''' </summary>
        Private Function PopulateFreeTextLine(ByVal freeTextLine As POPFreeTextLine, ByVal copyFrom As PurchaseOrderDetailDTO, ByVal popOrder As POPOrderReturn) As Boolean

            Dim valid As Boolean = True

            If Not PopulateUnitPriceAndDiscount(popOrder, False, freeTextLine, copyFrom) Then
                valid = False
            End If

            If Not String.IsNullOrWhiteSpace(copyFrom.ConfirmationRequired) Then
                freeTextLine.ConfirmationIntentType = PurchaseOrderSDAO.FindConfirmationValue(copyFrom.ConfirmationRequired)
            End If

            If copyFrom.RequestDeliveryDate.HasValue Then
                freeTextLine.RequestedDeliveryDate = copyFrom.RequestDeliveryDate.Value.Date
            End If

            If Not PopulateTaxCode(freeTextLine, copyFrom) Then
                valid = False
            End If

            If Not SetNominalSpecification(copyFrom, freeTextLine) Then
                valid = False
            End If
            If Not PopulateProjectAnalysis(freeTextLine, copyFrom) Then
                valid = False
            End If

            If valid Then
                'recalculate
                freeTextLine.RecalculateValues()
            End If

            Return valid
        End Function

        ''' <summary>
        ''' A tax code is only looked up when the DTO gives a short code or a name. With neither,
        ''' the line's existing tax code is kept and the result is True.
        ''' </summary>
        Private Function PopulateTaxCode(ByVal popLine As POPOrderReturnLine, ByVal copyFrom As PurchaseOrderDetailDTO) As Boolean
            If copyFrom.TaxCodeShort.HasValue OrElse Not String.IsNullOrWhiteSpace(copyFrom.TaxCode) Then

                Try

                    Dim taxCode = TaxAndTypeCodesSDAO.GetTaxCode(copyFrom)

                    If taxCode Is Nothing Then

                        AddMessage("InvalidTaxCode")
                        Return False

                    Else

                        ' On success both the name and the short code are written back to the DTO,
                        ' so the DTO matches the tax code actually set on the line.
                        copyFrom.TaxCode = taxCode.Name
                        copyFrom.TaxCodeShort = taxCode.Code
                        popLine.TaxCode = taxCode

                        Return True

                    End If

                Catch ex As TaxCodeMismatchException

                    ' A short code that disagrees with the name replaces the message parameters
                    ' with those two values for the mismatch message. Execution then falls through
                    ' to the False return below.
                    MessageParameters = New List(Of String) From {
                        copyFrom.TaxCodeShort.ToString,
                        copyFrom.TaxCode
                    }

                    AddMessage("MissMatchDetailTaxNameAndCode")

                End Try

                Return False

            End If

            Return True

        End Function

        ''' <summary>
        ''' Comment lines carry no prices, tax or nominal data, so only the supplier-document
        ''' visibility flag is copied, and only when it has a value. This always succeeds.
        ''' </summary>
        Private Function PopulateCommentLine(ByVal commentLine As POPCommentLine, ByVal copyFrom As PurchaseOrderDetailDTO) As Boolean

            ' ShowOnSupplierDocs
            If copyFrom.ShowOnAccountDocs.HasValue Then
                commentLine.ShowOnSupplierDocs = copyFrom.ShowOnAccountDocs.Value
            End If

            Return True
        End Function

        ''' <summary>
        ''' With no account reference the line keeps its current nominal specification.
        ''' </summary>
        Private Function SetNominalSpecification(purchaseOrderLine As PurchaseOrderDetailDTO, popLine As POPOrderReturnLine) As Boolean

            If String.IsNullOrWhiteSpace(purchaseOrderLine.NominalAccountDTO.AccountReference) Then

                Return True

            End If

            ' A missing cost centre or department becomes an empty string on the DTO itself before
            ' it is compared and passed to the factory.
            If purchaseOrderLine.NominalAccountDTO.CostCentre Is Nothing Then

                purchaseOrderLine.NominalAccountDTO.CostCentre = String.Empty

            End If

            If purchaseOrderLine.NominalAccountDTO.Department Is Nothing Then

                purchaseOrderLine.NominalAccountDTO.Department = String.Empty

            End If

            Dim purchaseOrderSetting = popLine.POPOrderReturn.POPLedger.Setting
            Dim detailNominalAccountInfo As FinancialNominalAccountDTO = purchaseOrderLine.NominalAccountDTO

            ' When the ledger setting forbids amending nominal codes, any change to account, cost
            ' centre or department is rejected. If all three match, the line passes unchanged.
            If Not purchaseOrderSetting.AmendNominalCodes Then

                If popLine.NominalAccountRef <> detailNominalAccountInfo.AccountReference OrElse
                    popLine.NominalCostCentre <> detailNominalAccountInfo.CostCentre OrElse
                    popLine.NominalDepartment <> detailNominalAccountInfo.Department Then

                    Me.AddMessage("NominalSpecificationModificationNotAllowed")

                    Return False

                End If

            End If

            ' A new specification is built only when the line has none or any part differs, so an
            ' identical specification is never replaced.
            If popLine.NominalSpecification Is Nothing OrElse
                popLine.NominalAccountRef <> detailNominalAccountInfo.AccountReference OrElse
                popLine.NominalCostCentre <> detailNominalAccountInfo.CostCentre OrElse
                popLine.NominalDepartment <> detailNominalAccountInfo.Department Then

                Dim nominalSpec = NominalSpecificationFactory.Factory.CreateNew(detailNominalAccountInfo.AccountReference,
                                                                                detailNominalAccountInfo.CostCentre,
                                                                                detailNominalAccountInfo.Department)

                popLine.NominalSpecification = nominalSpec

                detailNominalAccountInfo = Nothing
            End If

            Return True

        End Function

        ''' <summary>
        ''' Sets the discount first and then the unit buying price. When isAdditionalLine is True,
        ''' nothing is changed and the result is True. The only False result comes from a discount
        ''' that is not a number.
        ''' </summary>
        Private Function PopulateUnitPriceAndDiscount(popOrder As POPOrderReturn,
                                                      isAdditionalLine As Boolean,
                                                      popOrderLine As POPOrderReturnLine,
                                                      copyFrom As OrderFreeTextDTO) As Boolean

            If Not isAdditionalLine Then

                If Not String.IsNullOrWhiteSpace(copyFrom.UnitDiscount) Then

                    ' This registers Ex20320Exception as an allowable warning for this line before
                    ' the discount properties are assigned.
                    Sage.Accounting.Application.AllowableWarnings.Add(popOrderLine, GetType(Sage.Accounting.Exceptions.Ex20320Exception))

                    ' A trailing "%" marks a percentage. For example, " 12.5% " is trimmed, loses
                    ' the "%" and sets UnitDiscountPercent to 12.5, while "3.00" sets
                    ' UnitDiscountValue to 3.00.
                    Dim isPercent As Boolean = copyFrom.UnitDiscount.Trim().EndsWith("%")

                    Dim toParse As String

                    If isPercent Then
                        toParse = copyFrom.UnitDiscount.Trim().Substring(0, copyFrom.UnitDiscount.Trim.Length - 1)
                    Else
                        ' The value form is parsed without trimming. Decimal.TryParse and CDec
                        ' both use the current culture, so the decimal separator depends on the
                        ' server settings.
                        toParse = copyFrom.UnitDiscount
                    End If

                    Dim val As Decimal

                    'try to parse the value
                    If Decimal.TryParse(toParse, val) Then

                        If isPercent Then
                            popOrderLine.UnitDiscountPercent = CDec(toParse)
                        Else
                            popOrderLine.UnitDiscountValue = CDec(copyFrom.UnitDiscount)
                        End If

                    Else
                        Me.AddMessage("InvalidUseOfDiscount")
                        Return False
                    End If

                End If

                ' The unit buying price is only taken for free text and standard lines, and only
                ' when a unit price is given.
                If copyFrom.LineType = Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.FreeText OrElse
                       copyFrom.LineType = Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.LineType.Standard Then
                    If copyFrom.UnitPrice.HasValue Then
                        popOrderLine.UnitBuyingPrice = copyFrom.UnitPrice.Value
                    End If
                End If

            End If

            Return True

        End Function

        ''' <summary>
        ''' Copies each spare date, text, flag and number that the DTO supplies. Null values leave
        ''' the line's existing spare values unchanged, while an empty text is still copied.
        ''' </summary>
        Private Sub PopulateSpares(objectToValidate As OrderStandardItemDTO, standardLine As POPOrderReturnLine)

            If objectToValidate.SpareDate1.HasValue Then

                standardLine.SpareDate1 = objectToValidate.SpareDate1.Value

            End If

            If objectToValidate.SpareDate2.HasValue Then

                standardLine.SpareDate2 = objectToValidate.SpareDate2.Value

            End If

            If objectToValidate.SpareDate3.HasValue Then

                standardLine.SpareDate3 = objectToValidate.SpareDate3.Value

            End If

            If Not objectToValidate.SpareText1 Is Nothing Then

                standardLine.SpareText1 = objectToValidate.SpareText1

            End If

            If Not objectToValidate.SpareText2 Is Nothing Then

                standardLine.SpareText2 = objectToValidate.SpareText2

            End If

            If Not objectToValidate.SpareText3 Is Nothing Then

                standardLine.SpareText3 = objectToValidate.SpareText3

            End If

            If objectToValidate.SpareBit1.HasValue Then

                standardLine.SpareBit1 = objectToValidate.SpareBit1.Value

            End If

            If objectToValidate.SpareBit2.HasValue Then

                standardLine.SpareBit2 = objectToValidate.SpareBit2.Value

            End If

            If objectToValidate.SpareBit3.HasValue Then

                standardLine.SpareBit3 = objectToValidate.SpareBit3.Value

            End If

            If objectToValidate.SpareNumber1.HasValue Then

                standardLine.SpareNumber1 = objectToValidate.SpareNumber1.Value

            End If

            If objectToValidate.SpareNumber2.HasValue Then

                standardLine.SpareNumber2 = objectToValidate.SpareNumber2.Value

            End If

            If objectToValidate.SpareNumber3.HasValue Then

                standardLine.SpareNumber3 = objectToValidate.SpareNumber3.Value

            End If

        End Sub

    End Class

End Namespace
