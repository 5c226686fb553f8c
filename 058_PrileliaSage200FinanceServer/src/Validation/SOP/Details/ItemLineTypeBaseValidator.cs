/*
 * Holds the steps shared by item line validators: resolving the line's tax code through the tax
 * data object, and resolving its nominal account, cost centre and department into a Sage nominal
 * specification. Both steps write back to the DTO as well as to the Sage line. After success, the
 * DTO therefore holds the resolved tax code name and short code and the split nominal parts.
 * Subclasses decide where default nominal codes come from through PopulateDefaultNominalCodes,
 * which SetNominalSpecification calls only when the DTO names no nominal parts.
 */
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.Common;
using Sage.Accounting.SOP;
using Sage.Accounting.TaxModule;
using System;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Details
{
    /// <summary>
    /// This is the base class for item line type validators
    /// </summary>
    public abstract class ItemLineTypeBaseValidator<T> : LineBaseValidator<T> where T : OrderFreeTextDTO
    {
        protected readonly ISOPDAOBase SalesOrderSDAO;
        protected readonly TaxCodesAndTypesSDAO TaxSDAO;

        protected ItemLineTypeBaseValidator(IValidatorServiceAggregate validatorServiceAggregate, ISOPDAOBase salesOrderSdao, ITaxCodesAndTypesSDAO taxSdao) : base(validatorServiceAggregate)
        {
            SalesOrderSDAO = salesOrderSdao ?? throw new ArgumentNullException(nameof(salesOrderSdao));
            // The tax data object must be the concrete TaxCodesAndTypesSDAO; the cast turns any
            // other implementation into null, which throws here.
            TaxSDAO = taxSdao as TaxCodesAndTypesSDAO ?? throw new ArgumentNullException(nameof(taxSdao));
        }

        protected bool PopulateTaxCode(SOPOrderReturnLine sopLine, T copyFrom)
        {
            // With neither a short code nor a name given, the line keeps its current tax code, and
            // that code is copied back to the DTO so the DTO reflects what was used.
            if ((copyFrom.TaxCodeShort == null) && string.IsNullOrWhiteSpace(copyFrom.TaxCode))
            {
                copyFrom.TaxCodeShort = sopLine.TaxCode.Code;
                copyFrom.TaxCode = sopLine.TaxCode.Name;
                return true;
            }

            try
            {
                // A null result means no match was found. A TaxCodeMismatchException from this
                // lookup is caught below and reported with both the short code and the name.
                var taxCode = TaxSDAO.GetTaxCode(copyFrom);
                if (taxCode == null)
                {
                    // The message names the short code when one was given, and the name otherwise.
                    MessageParameters = copyFrom.TaxCodeShort != null ? new[] { copyFrom.TaxCodeShort.ToString() }.ToList() : new[] { copyFrom.TaxCode }.ToList();
                    AddMessage("InvalidDetailTaxCode");
                    return false;
                }

                sopLine.TaxCode = taxCode;
                // The DTO is normalised to the found code's name and short code, so a DTO carrying
                // only one form ends up holding both.
                copyFrom.TaxCode = taxCode.Name;
                copyFrom.TaxCodeShort = taxCode.Code;

                return true;
            }
            catch (TaxCodeMismatchException)
            {
                MessageParameters = new[] { copyFrom.TaxCodeShort.ToString(), copyFrom.TaxCode }.ToList();
                AddMessage("MissMatchDetailTaxNameAndCode");
            }

            return false;
        }

        protected bool SetNominalSpecification(T salesOrderLine, SOPOrderReturnLine sopLine)
        {
            // A combined NominalCode such as "4000-10-20" is split into account 4000, cost centre
            // 10 and department 20 before anything else, and a malformed one stops here.
            if (!SplitNominalCode(salesOrderLine.NominalAccountDTO))
            {
                return false;
            }

            var sopSetting = sopLine.SOPLedger.Setting;

            if (string.IsNullOrWhiteSpace(salesOrderLine.NominalAccountDTO.AccountReference)
                && string.IsNullOrWhiteSpace(salesOrderLine.NominalAccountDTO.CostCentre)
                && string.IsNullOrWhiteSpace(salesOrderLine.NominalAccountDTO.Department))
            {
                //If no nominal specification has been included in the salesOrderLine then use the default nominal codes from the customer
                PopulateDefaultNominalCodes(salesOrderLine, sopLine, sopSetting);
            }

            var nominalAccount = salesOrderLine.NominalAccountDTO;

            // When the ledger forbids amending nominal codes, any difference from the line's
            // current values is rejected, with null and empty counted as equal. This also applies
            // to customer defaults filled in just above.
            if (!sopSetting.AmendNominalCodes)
            {
                if ((sopLine.NominalAccountRef ?? "") != (nominalAccount.AccountReference ?? "") ||
                    (sopLine.NominalCostCentre ?? "") != (nominalAccount.CostCentre ?? "") ||
                    (sopLine.NominalDepartment ?? "") != (nominalAccount.Department ?? ""))
                {
                    MessageParameters = new System.Collections.Generic.List<string>();
                    AddMessage("NominalSpecificationModificationNotAllowed");
                    return false;
                }
            }

            // Null cost centre and department become empty strings before the comparison and the
            // factory call below.
            if (nominalAccount.CostCentre == null)
                nominalAccount.CostCentre = string.Empty;

            if (nominalAccount.Department == null)
                nominalAccount.Department = string.Empty;

            // An existing specification with the same three parts is kept as it is, so an
            // unchanged line gets no new specification.
            if (sopLine.NominalSpecification != null)
            {
                if ((sopLine.NominalAccountRef ?? "") == (nominalAccount.AccountReference ?? ""))
                {
                    if ((sopLine.NominalCostCentre ?? "") == (nominalAccount.CostCentre ?? ""))
                    {
                        if ((sopLine.NominalDepartment ?? "") == (nominalAccount.Department ?? ""))
                        {
                            return true;
                        }
                    }
                }
            }

            NominalSpecification nominalSpecification;
            try
            {
                // Any exception while creating or assigning the specification is reported as a
                // generic message carrying the exception's own text.
                nominalSpecification = NominalSpecificationFactory.Factory.CreateNew(nominalAccount.AccountReference, nominalAccount.CostCentre, nominalAccount.Department);
                sopLine.NominalSpecification = nominalSpecification;
            }
            catch (Exception ex)
            {
                this.AddMessage("Generic", ex.Message);
                return false;
            }

            return true;
        }

        protected abstract void PopulateDefaultNominalCodes(T salesOrderLine, SOPOrderReturnLine sopLine, SOPSetting sopSetting);

        protected void PopulateCustomerDefaultNominalCodes(T salesOrderLine, SOPOrderReturnLine sopLine)
        {
            var sopOrder = (SOPOrderReturn)salesOrderLine.OrderDTO.SageObject;
            // All three DTO parts are overwritten from the customer on the line's order.
            salesOrderLine.NominalAccountDTO.AccountReference = sopOrder.Customer.DefaultNominalAccountNumber;
            salesOrderLine.NominalAccountDTO.CostCentre = sopOrder.Customer.DefaultNominalCostCentre;
            salesOrderLine.NominalAccountDTO.Department = sopOrder.Customer.DefaultNominalDepartment;
        }

        private bool SplitNominalCode(FinancialNominalAccountDTO dto, char seperator = '-')
        {
            if (string.IsNullOrWhiteSpace(dto.NominalCode))
            {
                return true;
            }

            // The code is split at every separator, so "4000-10-20-1" gives four parts and
            // "4000-10" gives two, and both are rejected.
            var codes = dto.NominalCode.Split(seperator);

            if (codes.Count() != 3)
            {
                MessageParameters = new[] { $"Invalid nominal code value '{dto.NominalCode}'. Use 'Account Code-Cost Center-Department' format" }.ToList();
                AddMessage("Generic");
                return false;
            }

            dto.AccountReference = codes[0];
            dto.CostCentre = codes[1];
            dto.Department = codes[2];

            return true;
        }
    }
}
