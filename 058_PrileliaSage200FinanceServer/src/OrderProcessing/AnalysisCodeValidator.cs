using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Common.Exceptions;
using Sage.Accounting.Stock;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions.Common;
using System;
using System.Collections.Generic;
using Sage.Accounting.Common.Extensions;

namespace Prilelia.Sage200.Finance.Server.OrderProcessing
{
    /// <summary>
    /// Responsible for validating Analyses Codes when a user is trying to save an Order or a Quotation-type
    /// </summary>
    public class AnalysisCodeValidator : Sage200.Server.Validation.DTOValidatorBase<BusinessDTO>
    {
        /// <summary>
        /// Placeholder {0} takes the index 1 to 20, giving names such as AnalysisCode7.
        /// </summary>
        private const string AnalysisCodeFormat = "AnalysisCode{0}"; //The analysis code MUST be a string in this format => AnalysisCode1, AnalysisCode2, AnalysisCode3 ...(limit 1-20)

        // To make the validator instance available to Order Header and Detail
        private static IDTOValidator _instance = null;
        #region properties

        /// <summary>
        /// Flag to determine whether to amend Header Analysis Codes to those provided in the DTO
        /// Default to "false"; just provide the codes as default for users to see in the screen via the workflow GetDefaultAnalysesCodes<return>
        ///                     if "true", validator will use those codes to update the relevant analysis codes and pass down to the object save
        /// </summary>
        public bool? AmendHeaderAnalysisCodes
        {
            // Null counts as false.
            get;
            set;
        }

        /// <summary>
        /// Flag to determine whether to amend Detail Analysis Codes to those provided in the DTO
        /// Default to "false"; just provide the codes as default for users to see in the screen via the workflow GetDefaultAnalysesCodes<return>
        ///                   if "true", validator will use those codes to update the relevant analysis codes and pass down to the object save
        /// </summary>
        public bool? AmendDetailAnalysisCodes
        {
            get;
            set;
        }
        #endregion

        #region Validator
        /// <summary>
        /// Returns true without changes when amending is off for this DTO kind, when no entity is
        /// attached, or when no account is set; otherwise validation and amendment run against the
        /// entity.
        /// </summary>
        protected override bool InternalValidate(BusinessDTO objectToValidate)
        {
            // validate the Analysis Codes
            // cast the object to the interface so that we can handle both Header and Detail DTO types
            ISageObject sageObject = objectToValidate as ISageObject;
            Sage.Accounting.Common.IAnalysisCodedEntity entity = null;
            if (sageObject != null)
            {
                entity = sageObject.SageObject as Sage.Accounting.Common.IAnalysisCodedEntity;
            }

            // Every DTO passed in must implement IOrderAnalysis; any other type throws
            // InvalidCastException.
            var analysisDto = (IOrderAnalysis)objectToValidate;

            // get the Order DTO depending on whether it is header or line
            OrderDTO orderDto = null;
            if (analysisDto.IsHeaderAnalysis)
            {
                orderDto = (OrderDTO)objectToValidate;
            }
            else
            {
                // Line DTOs must derive from OrderStandardItemDTO, or this cast throws.
                var orderDetailBase = (OrderStandardItemDTO)objectToValidate;
                orderDto = orderDetailBase.OrderDTO;
            }

            // no amendment, just leave it
            if (analysisDto.IsHeaderAnalysis)
            {
                if (!AmendHeaderAnalysisCodes.GetValueOrDefault())
                    return true;
            }
            if (!analysisDto.IsHeaderAnalysis)
            {
                if (!AmendDetailAnalysisCodes.GetValueOrDefault())
                    return true;
            }

            // Check SageObject - in case we are running in a client side
            string accountCode = analysisDto.GetAccount();
            // Without an entity there is nothing to amend.
            if (entity == null || string.IsNullOrWhiteSpace(accountCode))
            {
                return true;
            }

            var analysisCodes = analysisDto.AnalysisCodesDTO;
            bool result = this.ValidateAnalysisCode(analysisCodes, analysisDto.IsHeaderAnalysis, entity);

            return result;
        }

        /// <summary>
        /// Copies each non-null incoming code that differs onto the entity and validates it, then
        /// validates all codes together; failures add messages and give false.
        /// </summary>
        private bool ValidateAnalysisCode(AnalysisCodesDTO analysisDto, bool isHeader, Sage.Accounting.Common.IAnalysisCodedEntity entity)
        {
            // header & line so far they have the same constant

            bool isValid = true;
            // Slots 1 to 20 are walked in order, matching AnalysisCode1 to AnalysisCode20.
            for (int ctr = 1; ctr <= 20; ctr++)
            {
                var incomingValue = "";
                string objectValue = entity.GetAnalysisValueByPropertyName(string.Format(AnalysisCodeFormat, ctr) );
                 switch (ctr)
                {
                    case 1: incomingValue = analysisDto.AnalysisCode1;
                        break;
                    case 2: incomingValue = analysisDto.AnalysisCode2;
                        break;
                    case 3: incomingValue = analysisDto.AnalysisCode3;
                        break;
                    case 4: incomingValue = analysisDto.AnalysisCode4;
                        break;
                    case 5: incomingValue = analysisDto.AnalysisCode5;
                        break;
                    case 6: incomingValue = analysisDto.AnalysisCode6;
                        break;
                    case 7: incomingValue = analysisDto.AnalysisCode7;
                        break;
                    case 8: incomingValue = analysisDto.AnalysisCode8;
                        break;
                    case 9: incomingValue = analysisDto.AnalysisCode9;
                        break;
                    case 10: incomingValue = analysisDto.AnalysisCode10;
                        break;
                    case 11: incomingValue = analysisDto.AnalysisCode11;
                        break;
                    case 12: incomingValue = analysisDto.AnalysisCode12;
                        break;
                    case 13: incomingValue = analysisDto.AnalysisCode13;
                        break;
                    case 14: incomingValue = analysisDto.AnalysisCode14;
                        break;
                    case 15: incomingValue = analysisDto.AnalysisCode15;
                        break;
                    case 16: incomingValue = analysisDto.AnalysisCode16;
                        break;
                    case 17: incomingValue = analysisDto.AnalysisCode17;
                        break;
                    case 18: incomingValue = analysisDto.AnalysisCode18;
                        break;
                    case 19: incomingValue = analysisDto.AnalysisCode19;
                        break;
                    case 20: incomingValue = analysisDto.AnalysisCode20;
                        break;
                }

                // if incoming value is not null, compare
                if (incomingValue != null)
                {
                    // Null and empty count as equal, so null against "" causes no write.
                    if ((objectValue ?? "") != (incomingValue ?? ""))
                    {
                        // amend the value
                        isValid &= entity.SetAnalysisValueByPropertyName(string.Format(AnalysisCodeFormat, ctr), incomingValue);

                        // if true, validate to see if still good
                        try
                        {
                            // Each changed code is checked straight away so the message names the
                            // slot that failed.
                            entity.ValidateAnalysisCodeValue(string.Format(AnalysisCodeFormat, ctr));
                        }
                        catch (AnalysisCodeValueDoesNotExistException e)
                        {
                            isValid = false;
                            AddMessage("Generic", e.Message);
                        }
                        catch (PropertyIsMandatoryException e)
                        {
                            isValid = false;
                            AddMessage("Generic", e.Message);
                        }
                        catch (Sage.Accounting.Exceptions.SageAccountingException e)
                        {
                            // Sage accounting failures become messages; a false isValid is kept
                            // for later slots, so any failure stops the full check from running.
                            isValid = false;
                            AddMessage("Generic", e.Message);
                        }
                        catch (Exception)
                        {
                            isValid = false;
                            // Any other exception type is rethrown unchanged.
                            throw;
                        }
                    }
                    
                }
                
            }

            // Extra validation
            if (isValid)
            {
                try
                {
                    // The cross-code check runs only when no earlier step set isValid to false.
                    entity.ValidateAllAnalysisCodeValues();
                }
                catch (AnalysisCodeValueDoesNotExistException e)
                {
                    isValid = false;
                    AddMessage("Generic", e.Message);
                }
                catch (PropertyIsMandatoryException e)
                {
                    isValid = false;
                    AddMessage("Generic", e.Message);
                }
                catch (Sage.Accounting.Exceptions.SageAccountingException e)
                {
                    isValid = false;
                    AddMessage("Generic", e.Message);
                }
                catch (Exception)
                {
                    isValid = false;
                    throw;
                }
            }
            return isValid;
        }

        /// <summary>
        /// Instance to allow Order Header and Order Detail to share Analysis Code Validator
        /// </summary>
        public static IDTOValidator GetInstance
        {
            get
            {
                // Lazily created without locking, so concurrent first calls can create more than
                // one instance.
                if (_instance == null)
                {
                    _instance = new AnalysisCodeValidator();
                }

                return _instance;
            }
        }
        #endregion
    }
}
