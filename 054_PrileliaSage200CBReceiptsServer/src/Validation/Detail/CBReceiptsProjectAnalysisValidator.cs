/*
 * Checks the project accounting part of a cash book detail line and, when it is valid, builds a
 * Sage project analysis item and stores it on the DTO. A blank project code passes without
 * building anything. Otherwise the project, cost item, nominal specification, tax code and then
 * narrative and goods value are resolved in that order. Each failure adds a message and returns
 * false. The detail's common DTO must already hold the Sage settlement journal instrument, which
 * feeds a payment or receipt analysis coordinator depending on the flag given to the constructor.
 */
using Autofac;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using log4net;
using Sage.Accounting.CashBook;
using Sage.Accounting.Common;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.ProjectCosting.Integration;
using Sage.Accounting.TaxModule;
using Sage.Common.Collections;
using System;
using System.Linq.Expressions;

namespace Prilelia.Sage200.CBReceipts.Server.Validation.Detail
{
    public class CBReceiptsProjectAnalysisValidator : DTOValidatorBase<CBReceiptDetailDTO>
    {
        protected ITaxCodesAndTypesSDAO TaxAndTypeCodesSDAO { get; set; }
        protected INominalAccountSDAO NominalAccountSDAO { get; set; }
        protected IProjectCodeSDAO ProjectCodeSDAO { get; set; }
        protected IProjectItemSDAO ProjectItemSDAO { get; set; }

        /// <summary>
        /// Chosen once per instance; it selects whether the payment or the receipt coordinator
        /// factory is used.
        /// </summary>
        private readonly bool _isPayment;

         public override bool IsCritical { get; } = true; //either all valid or none
         
        public CBReceiptsProjectAnalysisValidator(bool isPayment,
                        ITaxCodesAndTypesSDAO taxAndTypeCodesSDao, INominalAccountSDAO nominalAccountSDAO, 
                        IProjectCodeSDAO projectCodeSDAO, IProjectItemSDAO projectItemSDAO
                    )
        {
            TaxAndTypeCodesSDAO = taxAndTypeCodesSDao;
            NominalAccountSDAO = nominalAccountSDAO;
            ProjectCodeSDAO = projectCodeSDAO;
            ProjectItemSDAO = projectItemSDAO;
            _isPayment = isPayment;
        }

        protected override bool InternalValidate(CBReceiptDetailDTO objectToValidate)
        {
            // ProjectAccountingDTO is dereferenced without a check, so it must be non-null. A
            // whitespace-only code counts as blank, and in that case SageObject is left as it was.
            if (string.IsNullOrWhiteSpace(objectToValidate.ProjectAccountingDTO.ProjectCode))
                return true;

            // An invalid cast throws rather than adding a message. The later direct cast also
            // requires this same object to be a NominalSettlementJournalInstrument.
            var settlementJournalInstrument =
                (BankSettlementJournalInstrument) objectToValidate.CBCommonDTO.SageObject;
            var project = ProjectCodeSDAO.GetProject(objectToValidate.ProjectAccountingDTO.ProjectCode);
            if (project == null)
            {
                this.AddMessage("InvalidProjectCode", objectToValidate.ProjectAccountingDTO.ProjectCode);
                return false;
            }

            if (string.IsNullOrWhiteSpace(objectToValidate.ProjectAccountingDTO.ProjectItem))
            {
                // The null is cast so the call binds to the Expression overload of AddMessage
                // rather than the string one.
                this.AddMessage("ProjectItemRequired", (Expression<Func<CBReceiptDetailDTO, object>>) null);
                return false;
            }

            // The item is looked up under the project code as well, so an item code that exists
            // only under another project is rejected.
            var costItem = ProjectItemSDAO.GetProjectItem(objectToValidate.ProjectAccountingDTO.ProjectCode,
                objectToValidate.ProjectAccountingDTO.ProjectItem);
            if (costItem == null)
            {
                this.AddMessage("InvalidCostItem", objectToValidate.ProjectAccountingDTO.ProjectItem);
                return false;
            }

            var nominalSettlementJournalInstrument = (NominalSettlementJournalInstrument) settlementJournalInstrument;

            var projectAnalysisCoordinator = _isPayment
                ? PCProjectNominalPaymentAnalysisCoordinatorFactory.Factory.CreateNew(
                    nominalSettlementJournalInstrument)
                : PCProjectNominalReceiptAnalysisCoordinatorFactory.Factory.CreateNew(
                    nominalSettlementJournalInstrument);
            // Null or whitespace means cost. Any other value counts as cost only if it equals COST
            // in any case, so "Revenue" and "xyz" both give revenue here.
            projectAnalysisCoordinator.AsCostElseRevenue = string.IsNullOrWhiteSpace(objectToValidate.CBCommonDTO.AsCostElseRevenue) || objectToValidate.CBCommonDTO.AsCostElseRevenue.ToUpper() == "COST";

            // The new item is added to the coordinator's collection before it is filled in. If a
            // later step fails, it stays in that collection, but the DTO does not receive it.
            var projectAnalysisItem = projectAnalysisCoordinator.ProjectAnalysisItems.AddNew() as PCProjectAnalysisItem;
            projectAnalysisItem.Project = project as PCProject;
            projectAnalysisItem.ProjectCostItem = costItem;

            if (!FindAndSetNominalSpecification(objectToValidate, projectAnalysisItem, costItem))
                return false;

            if (!FindAndSetTaxCode(objectToValidate, projectAnalysisItem))
                return false;

            if (!PopulateProjectAnalsisDetails(objectToValidate, projectAnalysisItem))
                return false;

            // The DTO's SageObject is replaced with the analysis item only after every step has
            // passed.
            objectToValidate.SageObject = projectAnalysisItem;
            return true;
        }

        /// <summary>
        /// Compares account reference, cost centre and department, treating null as empty. For
        /// example, DTO "4000"/null/null matches a specification of "4000"/""/"", while a differing
        /// department in either direction fails.
        /// </summary>
        private bool CheckWhetherCostOrRevenue(CBReceiptDetailDTO copyFrom, NominalSpecification nominalSpecification)
        {
            return (copyFrom.NominalAccountDTO.AccountReference ?? "") == (nominalSpecification.Reference ?? "") &&
            (copyFrom.NominalAccountDTO.CostCentre ?? "") == (nominalSpecification.CostCentre ?? "") &&
            (copyFrom.NominalAccountDTO.Department ?? "") == (nominalSpecification.Department ?? "");

        }
        /// <summary>
        /// If the account reference is blank, no nominal specification is set on the item and the
        /// method returns true. Only the explicit lookup branch can fail.
        /// </summary>
        private bool FindAndSetNominalSpecification(CBReceiptDetailDTO copyFrom,
            PCProjectAnalysisItem projectAnalysisItem, PCProjectCostItem projectCostItem)
        {
            if (!string.IsNullOrWhiteSpace(copyFrom.NominalAccountDTO.AccountReference))
            {
                // This mutates the caller's DTO so that the comparisons below and any later lookup
                // see empty strings instead of nulls.
                SetDefaultCostCentreAndDepartment(copyFrom.NominalAccountDTO);
               
                var cbCommonDto = copyFrom.CBCommonDTO;
                // Cost wins when the value is null, is COST in any case, or the DTO's account,
                // cost centre and department all equal the item's default expense code, so an
                // account matching both defaults gets the expense one. Unlike InternalValidate, an empty or
                // whitespace value is not treated as cost here.
                if (cbCommonDto.AsCostElseRevenue == null || cbCommonDto.AsCostElseRevenue.ToUpper() == "COST" || CheckWhetherCostOrRevenue(copyFrom, projectCostItem.DefaultExpenseNominalCode))
                {
                    projectAnalysisItem.NominalSpecification = projectCostItem.DefaultExpenseNominalCode;
                }
                else if (cbCommonDto.AsCostElseRevenue != null  && (cbCommonDto.AsCostElseRevenue.ToUpper() == "REVENUE" || CheckWhetherCostOrRevenue(copyFrom, projectCostItem.DefaultRevenueNominalCode)))
                {
                    projectAnalysisItem.NominalSpecification = projectCostItem.DefaultRevenueNominalCode;
                }
                else
                {
                    // If neither default applies, the DTO's own account, cost centre and
                    // department are looked up. The failure message is added inside the lookup
                    // method.
                    var nominalSpecification = SetNominalSpecification(copyFrom);

                    if (nominalSpecification == null)
                        return false;

                    projectAnalysisItem.NominalSpecification = nominalSpecification;
                }
            }

            return true;
        }

        /// <summary>
        /// A tax code is optional. A blank code leaves the item's tax code untouched, while an
        /// unknown code fails with InvalidTaxCode.
        /// </summary>
        private bool FindAndSetTaxCode(CBReceiptDetailDTO copyFrom, PCProjectAnalysisItem projectAnalysisItem)
        {
            if (!string.IsNullOrWhiteSpace(copyFrom.TaxCode))
            {
                var taxCode = TaxAndTypeCodesSDAO.GetTaxCode(copyFrom.TaxCode);
                if (taxCode == null)
                {
                    this.AddMessage("InvalidTaxCode", copyFrom.TaxCode);
                    return false;
                }

                projectAnalysisItem.TaxCode = taxCode;
            }

            return true;
        }

        /// <summary>
        /// Always returns true. The description uses IsNullOrEmpty, so a whitespace-only
        /// description is still copied to the narrative. A null goods amount leaves GoodsValue as
        /// the coordinator created it.
        /// </summary>
        private bool PopulateProjectAnalsisDetails(CBReceiptDetailDTO copyFrom, PCProjectAnalysisItem projectAnalysisItem)
        {
            if (!string.IsNullOrEmpty(copyFrom.Description))
            {
                projectAnalysisItem.Narrative = copyFrom.Description;
            }

            if (copyFrom.GoodsAmount.HasValue)
            {
                projectAnalysisItem.GoodsValue = copyFrom.GoodsAmount.Value;
            }

            return true;
        }

        private NominalSpecification SetNominalSpecification(CBReceiptDetailDTO receiptDetailDTO)
        {
            // FindAndSetNominalSpecification already ensures a non-blank reference on the path from
            // there, so this check does not fire on that path.
            if (string.IsNullOrEmpty(receiptDetailDTO.NominalAccountDTO.AccountReference))
            {
                this.AddMessage("NominalAccountReferenceRequired", (Expression<Func<CBReceiptDetailDTO, object>>) null);
                return null;
            }

            // Repeating the defaulting is harmless because it only replaces nulls.
            SetDefaultCostCentreAndDepartment(receiptDetailDTO.NominalAccountDTO);

            // All three parts must match an existing nominal specification. An empty cost centre
            // or department is passed as such, not as null.
            var nominalSpecification = NominalAccountSDAO.GetNominalSpecification(
                receiptDetailDTO.NominalAccountDTO.AccountReference,
                receiptDetailDTO.NominalAccountDTO.CostCentre, receiptDetailDTO.NominalAccountDTO.Department);

            if (nominalSpecification == null)
            {
                this.AddMessage("InvalidNominalCode", (Expression<Func<CBReceiptDetailDTO, object>>) null);
                return null;
            }

            return nominalSpecification;
        }

        /// <summary>
        /// Only nulls are replaced with empty strings. Whitespace values are kept as they are, so
        /// they still take part in comparisons and lookups.
        /// </summary>
        private void SetDefaultCostCentreAndDepartment(FinancialNominalAccountDTO nominalAccountDTO)
        {
            if (nominalAccountDTO.CostCentre == null)
            {
                nominalAccountDTO.CostCentre = string.Empty;
            }

            if (nominalAccountDTO.Department == null)
            {
                nominalAccountDTO.Department = string.Empty;
            }
        }

    }
}
