/*
 * Copies the values of a purchase order line DTO onto its Sage POP line object, and reports any
 * value that Sage or a lookup rejects by adding a message and returning false. InternalValidate
 * picks a populate method from the Sage line's type. The standard, charge and free text paths
 * share helpers for the tax code, the unit price and discount, the nominal specification and
 * project analysis. The comment path only sets document visibility. A helper that fails does not
 * stop its caller, so one pass gathers every message for the line, and spare fields are copied
 * last whatever the line type.
 */
using System;
using System.Collections;
using System.Linq.Expressions;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail; 
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.POP;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.ProjectCosting.Integration;
using Sage.Accounting.Stock;
using Sage.Accounting.TaxModule;

namespace Prilelia.Sage200.Finance.Server.Validation.POP.Detail
{
    /// <summary>
    /// Validates one PurchaseOrderDetailDTO whose SageObject is already a POP line and whose
    /// OrderDTO.SageObject is the owning POPOrderReturn; both casts in InternalValidate depend on
    /// this.
    /// </summary>
    public class DetailValidator : DTOValidatorBase<PurchaseOrderDetailDTO>
    {
        /// <summary>
        /// Resolves landed cost type names and confirmation values.
        /// </summary>
        private readonly IPurchaseOrderSDAO _purchaseOrderSDAO;
        /// <summary>
        /// Looks up a tax code from the DTO's tax code name and short code.
        /// </summary>
        private readonly ITaxCodesAndTypesSDAO _taxSDAO;
        /// <summary>
        /// Resolves a project code to a project.
        /// </summary>
        private readonly IProjectCodeSDAO _projectCodeSDAO;
        /// <summary>
        /// Resolves a project item, looked up by both the project code and the item code.
        /// </summary>
        private readonly IProjectItemSDAO _projectItemSDAO;


        #region Constructors

        public DetailValidator(IPurchaseOrderSDAO purchaseOrderSDAO, ITaxCodesAndTypesSDAO taxSDAO,
            IProjectCodeSDAO projectCodeSDAO, IProjectItemSDAO projectItemSDAO)
        {
            // Each dependency is checked here, so the populate methods can call the SDAOs without
            // null checks.
            if (purchaseOrderSDAO == null)
                throw new ArgumentNullException(nameof(purchaseOrderSDAO));
            if (taxSDAO == null)
                throw new ArgumentNullException(nameof(taxSDAO));
            if (projectCodeSDAO == null)
                throw new ArgumentNullException(nameof(projectCodeSDAO));
            if (projectItemSDAO == null)
                throw new ArgumentNullException(nameof(projectItemSDAO));
            _purchaseOrderSDAO = purchaseOrderSDAO;
            _taxSDAO = taxSDAO;
            _projectCodeSDAO = projectCodeSDAO;
            _projectItemSDAO = projectItemSDAO;
        }

        #endregion

        protected override bool InternalValidate(PurchaseOrderDetailDTO objectToValidate)
        {
            // Deleted or ignored lines pass without any change to the Sage line.
            if (objectToValidate.IsDeleted || objectToValidate.IsIgnored)
            {
                return true;
            }

            var isValid = true;
            // Thrown as a plain Exception, which the catch below does not handle, so it reaches
            // the caller.
            if (objectToValidate.SageObject == null)
                throw new Exception("Sage Object not set");

            try
            {
                // The line type is read through the common base type, and the switch then casts
                // SageObject to the matching concrete line class.
                var detailLineType =
                    ((POPOrderReturnLine)objectToValidate.SageObject).LineType;
                switch (detailLineType)
                {
                    case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeStandard:
                        var standardLine = (POPStandardItemLine)objectToValidate.SageObject;
                        isValid = PopulateStandardLine(standardLine, objectToValidate, (POPOrderReturn)objectToValidate.OrderDTO.SageObject);
                        break;
                    case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeCharge:
                        var additionalCharge = (POPAdditionalChargeLine)objectToValidate.SageObject;
                        isValid = PopulateAdditionalChargesLine((POPOrderReturn)objectToValidate.OrderDTO.SageObject, additionalCharge, objectToValidate);
                        break;
                    case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeFreeText:
                        var freeTextLine = (POPFreeTextLine)objectToValidate.SageObject;
                        isValid = PopulateFreeTextLine(freeTextLine, objectToValidate, (POPOrderReturn)objectToValidate.OrderDTO.SageObject);
                        break;
                    case Sage.Accounting.OrderProcessing.LineTypeEnum.EnumLineTypeComment:
                        var commentLine = (POPCommentLine)objectToValidate.SageObject;
                        isValid = PopulateCommentLine(commentLine, objectToValidate);
                        break;
                    // A line type not listed here leaves isValid true and only gets its spare
                    // fields copied.
                    default:
                        break;
                }

                var popOrder = (POPOrderReturn)objectToValidate.OrderDTO.SageObject;

                // Runs even when the type-specific step returned false, but not when that step
                // threw a SageAccountingException.
                PopulateSpares(objectToValidate, (POPOrderReturnLine)objectToValidate.SageObject);

                return isValid;
            } catch (Sage.Accounting.Exceptions.SageAccountingException ex)
            {
                // A Sage exception from any setter becomes a validation message holding the
                // exception text, and the line is reported invalid.
                base.AddMessage(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// The tax code is resolved first, then price and discount, warehouse item, delivery date,
        /// nominal specification, project analysis and landed costs. Every step runs even after an
        /// earlier one fails.
        /// </summary>
        private bool PopulateStandardLine(POPStandardItemLine standardLine, PurchaseOrderDetailDTO copyFrom,
            POPOrderReturn popOrder)
        {
            var isValid = true;
            if (!PopulateTaxCode(standardLine, copyFrom))
            {
                isValid = false;
            }

            if (!PopulateUnitPriceAndDiscount(popOrder, false, standardLine, copyFrom))
            {
                isValid = false;
            }

            // The Warehouse name only decides whether the prepared WarehouseItem object is
            // assigned. The name itself is not looked up here.
            if (!string.IsNullOrWhiteSpace(copyFrom.Warehouse))
            {
                standardLine.WarehouseItem = (WarehouseItem)copyFrom.WarehouseItem;
            }

            if (copyFrom.RequestDeliveryDate.HasValue)
            {
                // Only the date part is kept, so any time of day in the input is dropped.
                standardLine.RequestedDeliveryDate = copyFrom.RequestDeliveryDate.Value.Date;
            }

            if (!SetNominalSpecification(copyFrom, standardLine))
            {
                isValid = false;
            }

            if (!PopulateProjectAnalysis(standardLine, copyFrom))
            {
                isValid = false;
            }

            // Landed cost values are applied only when the item's product group uses landed costs.
            // Otherwise, any landed cost input is ignored without a message.
            if (!string.IsNullOrWhiteSpace(copyFrom.LandedCostType) && standardLine.Item.ProductGroup.UseLandedCosts)
            {

                if (_purchaseOrderSDAO.FindLandedCostType(copyFrom.LandedCostType))
                {
                    LandedCostsTypeEnum landedCostsType;
                    // The input name is prefixed with "Enum" and matched case-insensitively, so an
                    // input "X" selects the member named EnumX. A name the SDAO accepts but that
                    // does not parse leaves the line unchanged and adds no message.
                    if (Enum.TryParse("Enum" + copyFrom.LandedCostType, true, out landedCostsType))
                    {
                        // The type is written only when it differs from the line's current one.
                        if ((short) landedCostsType != standardLine.LandedCostsType.LandedCostsType.ToInt16(null))
                        {
                            standardLine.LandedCostsValueTerms.LandedCostsType = landedCostsType;
                        }
                    }
                }
                else
                {
                    AddMessage("InvalidLandedCostType", copyFrom.LandedCostType, x => x.LandedCostType);
                    isValid = false;
                }

                // The value is applied even when the type name was rejected above.
                if (copyFrom.LandedCostValue.HasValue)
                {
                    standardLine.LandedCostsValue = copyFrom.LandedCostValue.Value;
                }
            }

            // Values are recalculated only when every step succeeded, so a failed line keeps the
            // values Sage held before it.
            if (isValid)
                standardLine.RecalculateValues();
            return isValid;
        }

        /// <summary>
        /// A blank project code skips project analysis and counts as valid. Once a project code is
        /// given, a valid project item is also required.
        /// </summary>
        private bool PopulateProjectAnalysis(POPOrderReturnLine popline, PurchaseOrderDetailDTO copyFrom)
        {
            if (string.IsNullOrWhiteSpace(copyFrom.ProjectAccountingDTO.ProjectCode))
                return true;

            // The coordinator is built over a one-element list that holds just this line, so the
            // project and cost item set on it apply to this line alone.
            ArrayList array = new ArrayList();
            array.Add(popline);
            POPOrderLineCoordinator popOrderlineCoordinator = POPOrderLineCoordinatorFactory.Factory.CreateNew(array);

            PCProjectItem project = _projectCodeSDAO.GetProject(copyFrom.ProjectAccountingDTO.ProjectCode);

            if (project != null)
            {
                // The project is set on the coordinator before the item is checked, so a later
                // item failure still leaves the project assigned.
                popOrderlineCoordinator.Project = (PCProject)project;
            }
            else
            {
                AddMessage("InvalidProjectCode", copyFrom.ProjectAccountingDTO.ProjectCode, x => x.ProjectAccountingDTO.ProjectCode);
                return false;
            }

            // Each failure returns at once, so at most one project message is added per line.
            if (string.IsNullOrWhiteSpace(copyFrom.ProjectAccountingDTO.ProjectItem))
            {
                AddMessage("ProjectItemRequired",x=> x.ProjectAccountingDTO.ProjectItem);
                return false;
            }

            PCProjectCostItem projectItem = _projectItemSDAO.GetProjectItem(
                copyFrom.ProjectAccountingDTO.ProjectCode, copyFrom.ProjectAccountingDTO.ProjectItem);

            if (projectItem != null)
            {
                popOrderlineCoordinator.ProjectCostItem = projectItem;
            }
            else
            {
                AddMessage("InvalidProjectItem", copyFrom.ProjectAccountingDTO.ProjectItem, x => x.ProjectAccountingDTO.ProjectItem);
                return false;
            }
            
            return true;
        }

        /// <summary>
        /// Passes true so the shared helper skips discount and buying price. The charge line takes
        /// UnitPrice as its ChargeValue instead and is not recalculated afterwards.
        /// </summary>
        private bool PopulateAdditionalChargesLine(POPOrderReturn popOrder, POPAdditionalChargeLine additionalCharge,
            PurchaseOrderDetailDTO copyFrom)
        {
            var isValid = true;
            if (!PopulateUnitPriceAndDiscount(popOrder, true, additionalCharge, copyFrom))
            {
                isValid = false;
            }

            if (copyFrom.UnitPrice != null)
            {
                additionalCharge.ChargeValue = copyFrom.UnitPrice.Value;
            }

            if (!PopulateTaxCode(additionalCharge, copyFrom))
            {
                isValid = false;
            }

            if (!SetNominalSpecification(copyFrom, additionalCharge))
            {
                isValid = false;
            }

            if (!PopulateProjectAnalysis(additionalCharge, copyFrom))
            {
                isValid = false;
            }
            
            return isValid;
        }

        /// <summary>
        /// Follows the same order as a standard line but has no warehouse or landed cost step. It
        /// sets the confirmation intent from the SDAO lookup of the input value.
        /// </summary>
        private bool PopulateFreeTextLine(POPFreeTextLine freeTextLine, PurchaseOrderDetailDTO copyFrom,
            POPOrderReturn popOrder)
        {
            var isValid = true;
            if (!PopulateUnitPriceAndDiscount(popOrder, false, freeTextLine, copyFrom))
            {
                isValid = false;
            }

            if (!string.IsNullOrWhiteSpace(copyFrom.ConfirmationRequired))
            {
                freeTextLine.ConfirmationIntentType = _purchaseOrderSDAO.FindConfirmationValue(copyFrom.ConfirmationRequired);
            }

            if (copyFrom.RequestDeliveryDate != null)
            {
                freeTextLine.RequestedDeliveryDate = copyFrom.RequestDeliveryDate.Value.Date;
            }

            if (!PopulateTaxCode(freeTextLine, copyFrom))
            {
                isValid = false;
            }

            if (!SetNominalSpecification(copyFrom, freeTextLine))
            {
                isValid = false;
            }

            if (!PopulateProjectAnalysis(freeTextLine, copyFrom))
            {
                isValid = false;
            }

            if (isValid)
                freeTextLine.RecalculateValues();
            
            return isValid;
        }

        /// <summary>
        /// Returns true without a lookup when neither the short code nor the name is given. Either
        /// one alone is enough to look one up.
        /// </summary>
        private bool PopulateTaxCode(POPOrderReturnLine popLine, PurchaseOrderDetailDTO copyFrom)
        {
            if ((copyFrom.TaxCodeShort == null)
                && string.IsNullOrWhiteSpace(copyFrom.TaxCode))
            {
                return true;
            }

            try
            {
                var taxCode = _taxSDAO.GetTaxCode(copyFrom);
                // The message names whichever value the caller supplied. The short code is
                // preferred when both are present, so TaxCodeShort = 5 reports "5" against the
                // TaxCodeShort property.
                if (taxCode == null)
                {
                    Expression<Func<PurchaseOrderDetailDTO, object>> property;
                    if (copyFrom.TaxCodeShort == null)
                        property = x => x.TaxCode;
                    else
                        property = x => x.TaxCodeShort;

                    AddMessage("InvalidTaxCode",
                        (copyFrom.TaxCodeShort == null) ? copyFrom.TaxCode : copyFrom.TaxCodeShort.Value.ToString(),
                        property);

                    return false;
                }

                // Both DTO fields are overwritten with the found code's name and number, so later
                // readers of the DTO see a consistent pair.
                copyFrom.TaxCode = taxCode.Name;
                copyFrom.TaxCodeShort = taxCode.Code;

                popLine.TaxCode = taxCode;
                return true;
            }
            catch (TaxCodeMismatchException)
            {
                AddMessage("MissMatchDetailTaxNameAndCode", new []{copyFrom.TaxCodeShort.ToString(), copyFrom.TaxCode});
            }

            return false;
        }

        /// <summary>
        /// Always valid. It only maps ShowOnAccountDocs to the supplier document flag when that
        /// flag is given.
        /// </summary>
        private bool PopulateCommentLine(POPCommentLine commentLine, PurchaseOrderDetailDTO copyFrom)
        {
            if (copyFrom.ShowOnAccountDocs != null)
            {
                commentLine.ShowOnSupplierDocs = copyFrom.ShowOnAccountDocs.Value;
            }

            return true;
        }

        /// <summary>
        /// A blank account reference keeps the line's current nominal specification. Null cost
        /// centre and department on the DTO are replaced with empty strings, which changes the DTO,
        /// so the comparisons and the factory call below get non-null parts.
        /// </summary>
        private bool SetNominalSpecification(PurchaseOrderDetailDTO purchaseOrderLine, POPOrderReturnLine popLine)
        {
            if (string.IsNullOrWhiteSpace(purchaseOrderLine.NominalAccountDTO.AccountReference))
            {
                return true;
            }

            if (purchaseOrderLine.NominalAccountDTO.CostCentre == null)
            {
                purchaseOrderLine.NominalAccountDTO.CostCentre = string.Empty;
            }

            if (purchaseOrderLine.NominalAccountDTO.Department == null)
            {
                purchaseOrderLine.NominalAccountDTO.Department = string.Empty;
            }

            var popSettings = popLine.POPOrderReturn.POPLedger.Setting;
            var segment = purchaseOrderLine.NominalAccountDTO;

            // When the ledger setting forbids amending nominal codes, any difference in account,
            // cost centre or department fails the line. Input equal to the current codes still
            // passes.
            if (!popSettings.AmendNominalCodes)
            {
                if (((popLine.NominalAccountRef ?? "") != (segment.AccountReference ?? ""))
                    || ((popLine.NominalCostCentre ?? "") != (segment.CostCentre ?? ""))
                    || ((popLine.NominalDepartment ?? "") != (segment.Department ?? "")))
                {
                    AddMessage("NominalSpecificationModificationNotAllowed");
                    return false;
                }
            }

            // A line whose existing specification already matches all three parts keeps it. For
            // example, a line on account 4000 with blank cost centre and department, given 4000
            // and null for the other two, is left unchanged.
            if ((popLine.NominalSpecification != null))
            {
                if (
                    (!((popLine.NominalAccountRef ?? "") != (segment.AccountReference ?? ""))
                     && !((popLine.NominalCostCentre ?? "") != (segment.CostCentre ?? ""))
                     && !((popLine.NominalDepartment ?? "") != (segment.Department ?? ""))))
                {
                    return true;
                }
            }

            // Reached when there is no specification yet or a part differs. In that case a new
            // specification replaces the old one.
            var newSpecification = NominalSpecificationFactory.Factory.CreateNew(
                segment.AccountReference, segment.CostCentre, segment.Department);

            popLine.NominalSpecification = newSpecification;
            return true;
        }

        /// <summary>
        /// With isAdditionalLine true, nothing is set and the result is true. The only failure is a
        /// discount string that does not parse as a decimal.
        /// </summary>
        private bool PopulateUnitPriceAndDiscount(POPOrderReturn popOrder, bool isAdditionalLine,
            POPOrderReturnLine popOrderLine, OrderFreeTextDTO copyFrom)
        {
            if (!isAdditionalLine)
            {
                if (!string.IsNullOrWhiteSpace(copyFrom.UnitDiscount))
                {
                    // Registered for this line before either discount setter runs, so the
                    // registration is in place when they do.
                    Application.AllowableWarnings.Add(popOrderLine, typeof(Sage.Accounting.Exceptions.Ex20320Exception));
                    // A trailing "%" marks a percentage. For example, " 5% " is trimmed to "5%"
                    // and becomes a UnitDiscountPercent of 5. The string "2.50" sets a
                    // UnitDiscountValue of 2.50.
                    var isPercent = copyFrom.UnitDiscount.Trim().EndsWith("%");
                    var discountStr = isPercent ? copyFrom.UnitDiscount.Trim().Substring(0, copyFrom.UnitDiscount.Trim().Length - 1) : copyFrom.UnitDiscount;
                    decimal valueConverted;
                    if (!decimal.TryParse(discountStr, out valueConverted))
                    {
                        AddMessage("InvalidUseOfDiscount", copyFrom.UnitDiscount, x => x.UnitDiscount);
                        return false;
                    }

                    if (isPercent)
                    {
                        popOrderLine.UnitDiscountPercent = Conversions.ToDecimal(discountStr);
                    }
                    else
                    {
                        popOrderLine.UnitDiscountValue = Conversions.ToDecimal(copyFrom.UnitDiscount);
                    }
                }

                // Standard and free text lines take their buying price here; a charge line comes
                // with isAdditionalLine set and takes its UnitPrice as its charge value instead.
                if (copyFrom.LineType == LineType.Charge || copyFrom.LineType == LineType.Standard || copyFrom.LineType == LineType.FreeText)
                {
                    if (copyFrom.UnitPrice.HasValue)
                    {
                        popOrderLine.UnitBuyingPrice = copyFrom.UnitPrice.Value;
                    }
                }
            }
            return true;
        }


        /// <summary>
        /// Only spare values present on the DTO overwrite the line. A null value leaves the line's
        /// existing spare untouched, so a spare cannot be cleared through here.
        /// </summary>
        private void PopulateSpares(OrderStandardItemDTO objectToValidate, POPOrderReturnLine standardLine)
        {
            if (objectToValidate.SpareDate1 != null)
            {
                standardLine.SpareDate1 = (DateTime)objectToValidate.SpareDate1;
            }
            if (objectToValidate.SpareDate2 != null)
            {
                standardLine.SpareDate2 = (DateTime) objectToValidate.SpareDate2;
            }
            if (objectToValidate.SpareDate3 != null)
            {
                standardLine.SpareDate3 = (DateTime) objectToValidate.SpareDate3;
            }
            if (objectToValidate.SpareText1 != null)
            {
                standardLine.SpareText1 = objectToValidate.SpareText1;
            }
            if (objectToValidate.SpareText2 != null)
            {
                standardLine.SpareText2 = objectToValidate.SpareText2;
            }
            if (objectToValidate.SpareText3 != null)
            {
                standardLine.SpareText3 = objectToValidate.SpareText3;
            }
            if (objectToValidate.SpareBit1 != null)
            {
                standardLine.SpareBit1 = (bool) objectToValidate.SpareBit1;
            }
            if (objectToValidate.SpareBit2 != null)
            {
                standardLine.SpareBit2 = (bool) objectToValidate.SpareBit2;
            }
            if (objectToValidate.SpareBit3 != null)
            {
                standardLine.SpareBit3 = (bool) objectToValidate.SpareBit3;
            }
            if (objectToValidate.SpareNumber1 != null)
            {
                standardLine.SpareNumber1 = objectToValidate.SpareNumber1.Value;
            }
            if (objectToValidate.SpareNumber2 != null)
            {
                standardLine.SpareNumber2 = objectToValidate.SpareNumber2.Value;
            }
            if (objectToValidate.SpareNumber3 != null)
            {
                standardLine.SpareNumber3 = objectToValidate.SpareNumber3.Value;
            }
        }  
    }
}
