/*
 * Runs the validation pipeline over a sheet of purchase orders, one order at a time, and reports
 * progress as it goes. Each order passes through line-type setting, the ignore check, header item
 * validation, analysis codes, line mapping and required-detail checks on each line. Per-line
 * detail and analysis checks follow, and the final group runs only in fast validation mode.
 * Depending on the stage, a failure either skips the rest of an order or ends the whole run. The
 * analysis validator's amend settings are read once from the first order that reaches that stage
 * and are shared by all later orders.
 */
using Prilelia.API.Common.Exceptions;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Server.Validation.Order;
using Prilelia.Sage200.Finance.Server.Validation.POP.Order;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.POP;
using System;

namespace Prilelia.Sage200.Finance.Server.Validation.POP.Group
{
    public class PurchaseOrderValidatorGroupBase : S200DTOValidatorGroup
    {
        private readonly IDTOValidator _purchaseOrderRequiredDetailValidator;
        private readonly IDTOValidatorGroup _purchaseOrderDetailsValidator;
        private readonly IPurchaseOrderValidatorBase _purchaseItemValidator;
        private readonly IDTOValidator _mapOrderItemValidator;
        private readonly IDTOValidatorGroup _purchaseOrderFinalValidator;
        /// <summary>
        /// Every validator is required; a null argument throws ArgumentNullException naming the
        /// parameter.
        /// </summary>
        public PurchaseOrderValidatorGroupBase(
            IDTOValidator purchaseOrderRequiredDetailValidator,
            IDTOValidatorGroup purchaseOrderDetailsValidator,
            IPurchaseOrderValidatorBase purchaseItemValidator,
            IDTOValidator mapOrderItemValidator,
            IDTOValidatorGroup purchaseOrderFinalValidator,
            Prilelia.Sage200.Finance.Server.OrderProcessing.AnalysisCodeValidator analysisValidator,
            Prilelia.Sage200.Finance.Server.Validation.Order.LineTypeSetterValidator lineTypeSetterValidator,
            Prilelia.Sage200.Finance.Server.Validation.Order.OrderIgnoreValidator orderIgnoreValidator)
        {
            _purchaseOrderRequiredDetailValidator = purchaseOrderRequiredDetailValidator?? throw new ArgumentNullException("purchaseOrderRequiredDetailValidator"); ;
            _purchaseOrderDetailsValidator = purchaseOrderDetailsValidator ?? throw new ArgumentNullException("purchaseOrderDetailsValidator"); ;
            _purchaseItemValidator = purchaseItemValidator ?? throw new ArgumentNullException("purchaseItemValidator"); ;
            _mapOrderItemValidator = mapOrderItemValidator ?? throw new ArgumentNullException("mapOrderItemValidator"); ;
            _purchaseOrderFinalValidator = purchaseOrderFinalValidator ?? throw new ArgumentNullException("purchaseOrderFinalValidator"); ;
            _analysisValidator = analysisValidator ?? throw new ArgumentNullException("analysisValidator");
            _lineTypeSetterValidator = lineTypeSetterValidator ?? throw new ArgumentNullException("lineTypeSetterValidator");
            _orderIgnoreValidator = orderIgnoreValidator ?? throw new ArgumentNullException("orderIgnoreValidator");
        }
        private readonly Prilelia.Sage200.Finance.Server.OrderProcessing.AnalysisCodeValidator _analysisValidator;
        private readonly Prilelia.Sage200.Finance.Server.Validation.Order.LineTypeSetterValidator _lineTypeSetterValidator;
        private readonly Prilelia.Sage200.Finance.Server.Validation.Order.OrderIgnoreValidator _orderIgnoreValidator;

        /// <summary>
        /// Returns false if any stage failed for any order reached; it may return before later
        /// orders are seen.
        /// </summary>
        protected override bool InternalValidate(BusinessDTO objectToValdate)
        {

            bool result = true;
            int i = 1;
            int count = objectToValdate.Children.Count;
            string progressMessage = "Validating purchase order for an account {0} ({1}/{2})";
            // Only these three held validators receive the group's mode here.
            _purchaseOrderDetailsValidator.ValidationMode = ValidationMode;
            _purchaseOrderFinalValidator.ValidationMode = ValidationMode;
            _purchaseItemValidator.ValidationMode = ValidationMode;

            foreach (PurchaseOrderDTOBase purchaseOrder in objectToValdate.Children)
            {
                // Progress shows the account and position, e.g. "(2/5)" for the second of five
                // orders.
                SetProgress(string.Format(progressMessage, purchaseOrder.Account, i, count));

                // Both run before the ignore test, so every order goes through them; ignored
                // orders then skip all later stages.
                if (!_lineTypeSetterValidator.Validate(purchaseOrder))
                    result = false;

                if (!_orderIgnoreValidator.Validate(purchaseOrder))
                    result = false;
                if (purchaseOrder.IsIgnored)
                    continue;
    

                // A failure skips every later stage for this order, but the loop moves on to the
                // next one.
                if (!_purchaseItemValidator.Validate(purchaseOrder))
                {
                    result = false;
                    continue;
                }
                // Filled once, from the ledger settings of the first order to get this far, and
                // then reused for every later order on the sheet.
                if (!_analysisValidator.AmendHeaderAnalysisCodes.HasValue || !_analysisValidator.AmendDetailAnalysisCodes.HasValue)
                {
                    _analysisValidator.AmendHeaderAnalysisCodes = ((POPOrderReturn)purchaseOrder.SageObject).POPLedger.Setting.AmendHeaderAnalysisCodes;
                    _analysisValidator.AmendDetailAnalysisCodes = ((POPOrderReturn)purchaseOrder.SageObject).POPLedger.Setting.AmendAnalysisCodes;
                }

                if (!_analysisValidator.Validate(purchaseOrder))
                    result = false;             

                // An order whose status has just changed to on hold skips mapping and all line
                // validation.
                if (purchaseOrder.IsStatusChanged && purchaseOrder.IsOrderOnHold==true)
                {
                    continue;
                }

                // In fast mode a mapping failure skips the line checks for this order; otherwise
                // they still run.
                if (!_mapOrderItemValidator.Validate(purchaseOrder))
                {
                    result = false;
                    if (FastValidate)
                        continue;
                }

                int iLine = 1;
                int Linecount = purchaseOrder.Children.Count;
                foreach (PurchaseOrderDetailDTO dto in purchaseOrder.Children)
                {
                    SetProgress(string.Format(progressMessage + ". Validating line {3}\\{4}", purchaseOrder.Account, i, count, iLine, Linecount));
                    iLine++;
                    if (!_purchaseOrderRequiredDetailValidator.Validate(dto))
                    {
                        result = false;
                    }
                }

                i++;
                

                // Any failure so far, from this or an earlier order, ends the run before detail
                // validation, so later orders are not validated.
                if (!result)
                    return result;

                // Each line gets both checks even after a failure, so all its errors are
                // collected.
                foreach (PurchaseOrderDetailDTO pod in purchaseOrder.Children)
                {
                    if (!_purchaseOrderDetailsValidator.Validate(pod))
                        result = false;

                    if (!_analysisValidator.Validate(pod))
                        result = false;
                }

                // The final group runs only in fast mode and only when everything so far passed;
                // its result then becomes the running result.
                if (FastValidate)
                {
                    if (!result)
                        return result;

                    result = _purchaseOrderFinalValidator.Validate(purchaseOrder);
                }
                
            }

            return result;
        }

        /// <summary>
        /// Yields null; InternalValidate calls each held validator directly instead.
        /// </summary>
        protected override System.Collections.Generic.List<Prilelia.API.Common.Validation.IDTOValidator> Validators
        {
            get
            {
                return null;
            }
        }
    }
}
