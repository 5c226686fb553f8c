using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.Validation.Order;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using System;
using System.Collections.Generic;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Groups
{
    /// <summary>
    /// This validator handles Sales Order validating (Standard Batch header validations, Analysis Validations and Line Validations).
    /// Header validations are done once and Detail Line Validations are done for each Detail Line
    /// </summary>
    public class SalesOrderValidatorGroupBase : S200DTOValidatorGroup
    {
        private readonly S200DTOValidatorGroup _salesOrderBatchValidator;
        private readonly S200DTOValidatorGroup _detailsValidatorGroup;
        private readonly LineTypeSetterValidator _lineTypeSetterValidator;
        private readonly OrderIgnoreValidator _orderIgnoreValidator;
        private readonly AnalysisCodeValidator _analysisValidator;
        private readonly IDTOValidator _detailLineMappingValidator;
        private readonly IDTOValidator _salesOrderFinalValidator;

        public SalesOrderValidatorGroupBase(S200DTOValidatorGroup salesOrderBatchValidator,
                                        S200DTOValidatorGroup detailsValidatorGroup,
                                        LineTypeSetterValidator lineTypeSetterValidator,
                                        OrderIgnoreValidator orderIgnoreValidator,
                                        AnalysisCodeValidator analysisValidator,
                                        IDTOValidator detailLineMappingValidator,
                                        IDTOValidator salesOrderFinalValidatorGroup)
        {
            _salesOrderBatchValidator = salesOrderBatchValidator ?? throw new ArgumentNullException("salesOrderBatchValidator");
            _detailsValidatorGroup = detailsValidatorGroup ?? throw new ArgumentNullException("detailsValidatorGroup");
            _lineTypeSetterValidator = lineTypeSetterValidator ?? throw new ArgumentNullException("lineTypeSetterValidator");
            _orderIgnoreValidator = orderIgnoreValidator ?? throw new ArgumentNullException("orderIgnoreValidator");
            _analysisValidator = analysisValidator ?? throw new ArgumentNullException("analysisValidator");

            _salesOrderFinalValidator = salesOrderFinalValidatorGroup ?? throw new ArgumentNullException("salesOrderFinalValidatorGroup");
            _detailLineMappingValidator = detailLineMappingValidator ?? throw new ArgumentNullException("detailLineMappingValidator");
        }

        /// <summary>
        /// Order of steps: line types, ignore check, header, analysis settings, header analysis,
        /// line mapping, each line, the before-final hook, then confirm in Full and Save mode. An
        /// ignored order returns early, and a header failure always stops before any lines are
        /// checked.
        /// </summary>
        protected override bool InternalValidate(BusinessDTO objectToValdate)
        {
            bool success = true;

            //Analysis Validation Mode Setting
            _salesOrderBatchValidator.ValidationMode = this.ValidationMode;
            // Every child validator gets this group's mode so that the whole order is checked the
            // same way. The final validator is set separately in FinalValidation.
            _detailsValidatorGroup.ValidationMode = this.ValidationMode;
            _lineTypeSetterValidator.ValidationMode = this.ValidationMode;
            _orderIgnoreValidator.ValidationMode = this.ValidationMode;
            _analysisValidator.ValidationMode = this.ValidationMode;
            _detailLineMappingValidator.ValidationMode = this.ValidationMode;

            SalesOrderDTOBase obj = (SalesOrderDTOBase)objectToValdate;
            SetProgress("Validating sales order for an account " + obj.Account);

            //Set the line type as the senario may be that we define it on the Analysis code field.
            if (!_lineTypeSetterValidator.Validate(obj))
            {
                success = false;
            }

            // Runs even if line type setting failed, so IsIgnored is known before the early return
            // below.
            if (!_orderIgnoreValidator.Validate(obj))
                success = false;

            //Don't do any further validation if the order is ignored
            if (obj.IsIgnored)
            {
                // An ignored order returns here, so a line type failure can still make it false.
                return success;
            }

            //Validate a order header portion
            if (!_salesOrderBatchValidator.Validate(obj))
            {
                success = false;
                //Cannot procceed with line validation if a order dto validation failed.
                return success;
            }

            //Allows to validate analysis codes for an order correctly otherwise sets the amend codes all the time. Runs only once per batch
            if (!_analysisValidator.AmendHeaderAnalysisCodes.HasValue || _analysisValidator.AmendDetailAnalysisCodes.HasValue)
            {
                // Copies the ledger's amend settings onto the analysis validator before header
                // analysis codes are checked.
                _analysisValidator.AmendHeaderAnalysisCodes = ((Sage.Accounting.SOP.SOPOrderReturn)obj.SageObject).SOPLedger.Setting.AmendHeaderAnalysisCodes;
                _analysisValidator.AmendDetailAnalysisCodes = ((Sage.Accounting.SOP.SOPOrderReturn)obj.SageObject).SOPLedger.Setting.AmendAnalysisCodes;
            }

            //Validate Header Analysis codes
            if (!_analysisValidator.Validate(obj))
            {
                success = false;
            }

            //Validate only headers. Do not process tansaction lines
            if (!((OrderDTO)objectToValdate).IsHeaderOnly)
            {
                //Map the detail lines
                if (!_detailLineMappingValidator.Validate(obj))
                {
                    success = false;
                    // With FastValidate a mapping failure returns straight away. Without it, the
                    // failure still stops processing at the next check.
                    if (FastValidate)
                    {
                        return success;
                    }
                }

                //Do not progress to the line DTOs if there is some issue found.
                if (!success)
                {
                    // Reached when any earlier step failed (line types, header analysis or
                    // mapping), so lines are never validated on top of a broken header or mapping.
                    return success;
                }

                //Validate Detail lines
                foreach (SalesOrderItemDTO line in objectToValdate.Children)
                {
                    //Validate line
                    if (!_detailsValidatorGroup.Validate(line))
                        success = false;

                    //Validate Detail Analysis codes
                    if (!_analysisValidator.Validate(line))
                    {
                        // Lines are not short-circuited: every line is checked, so all line errors
                        // are reported in one pass.
                        success = false;
                    }
                }
            }

            // Runs in every mode and for header-only orders, and can still turn success to false.
            if (!BeforeFinalValidation(obj))
            {
                success = false;
            }

            // A failed order is not confirmed.
            if (this.ValidationMode == Prilelia.DTO.Base.Enums.ValidationMode.Full)
            {
                if (!success)
                {
                    return success;
                }
            }

            //Confirm order: a save confirms too, so its credit-limit warning is put to the user.
            if ((this.ValidationMode == Prilelia.DTO.Base.Enums.ValidationMode.Full
                 || this.ValidationMode == Prilelia.DTO.Base.Enums.ValidationMode.Save)
                && success)
            {
                //Write the order
                success = FinalValidation(obj);
            }

            
			return success;
            
        }

        /// <summary>
        /// True if any of the twenty analysis codes on the line is non-null. An empty string counts
        /// as present. Throws if AnalysisCodesDTO is null.
        /// </summary>
        private bool IsAnyAnalysisCode(SalesOrderItemDTO line)
        {
            if (line.AnalysisCodesDTO.AnalysisCode1 != null ||
                line.AnalysisCodesDTO.AnalysisCode2 != null ||
                line.AnalysisCodesDTO.AnalysisCode3 != null ||
                line.AnalysisCodesDTO.AnalysisCode4 != null ||
                line.AnalysisCodesDTO.AnalysisCode5 != null ||
                line.AnalysisCodesDTO.AnalysisCode6 != null ||
                line.AnalysisCodesDTO.AnalysisCode7 != null ||
                line.AnalysisCodesDTO.AnalysisCode8 != null ||
                line.AnalysisCodesDTO.AnalysisCode9 != null ||
                line.AnalysisCodesDTO.AnalysisCode10 != null ||
                line.AnalysisCodesDTO.AnalysisCode11 != null ||
                line.AnalysisCodesDTO.AnalysisCode12 != null ||
                line.AnalysisCodesDTO.AnalysisCode13 != null ||
                line.AnalysisCodesDTO.AnalysisCode14 != null ||
                line.AnalysisCodesDTO.AnalysisCode15 != null ||
                line.AnalysisCodesDTO.AnalysisCode16 != null ||
                line.AnalysisCodesDTO.AnalysisCode17 != null ||
                line.AnalysisCodesDTO.AnalysisCode18 != null ||
                line.AnalysisCodesDTO.AnalysisCode19 != null ||
                line.AnalysisCodesDTO.AnalysisCode20 != null)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Stuff to be performed before the final validation
        /// </summary>
        /// <param name="objectToValidate"></param>
        /// <returns></returns>
        protected virtual bool BeforeFinalValidation(SalesOrderDTOBase objectToValidate)
        {
            // Default hook passes. Subclasses override it to add checks that must run after line
            // validation but before the order is written.
            return true;
        }

        /// <summary>
        /// Does the final validation, confirms and writes the order
        /// </summary>
        /// <param name="objectToValidate"></param>
        /// <returns></returns>
        protected virtual bool FinalValidation(SalesOrderDTOBase objectToValidate)
        {
            // Passes the mode on to the final validator, since the earlier mode assignments do not
            // include it.
            _salesOrderFinalValidator.ValidationMode = this.ValidationMode;
            return _salesOrderFinalValidator.Validate(objectToValidate);
        }

        /// <summary>
        /// Collection of validators that build up the validator group. Order of validators is important.
        /// </summary>
        protected override List<IDTOValidator> Validators
        {
            get
            {
                // Null because this group runs its validators explicitly in InternalValidate
                // instead of through a list.
                return null;
            }
        }

    }
}
