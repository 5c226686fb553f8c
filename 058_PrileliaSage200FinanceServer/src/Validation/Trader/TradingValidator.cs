/*
 * Copies trading settings from a trader DTO onto the Sage trader object it carries, checking each
 * value first. The settings are the default tax code, tax number, months to keep transactions,
 * order priority, up to twenty analysis codes and the default nominal account. Each stage adds its
 * own messages and returns a flag. Valid values are written straight to the trader, so a
 * validation that fails overall can still leave some fields changed. Tax codes and nominal
 * specifications are looked up through Sage object store queries or the injected nominal account
 * DAO.
 */
using System;
using Prilelia.API.Types.Exceptions;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Common;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.TaxModule;
using Sage.Accounting.TradeLedger;
using Microsoft.VisualBasic.CompilerServices;
using System.Linq;
using System.Collections.Generic;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
    public class TradingValidator : DTOValidatorBase<TraderDTO>
    {
        private readonly INominalAccountSDAO _nominalAccountSDAO;

        public TradingValidator(INominalAccountSDAO nominalAccountSDAO)
        {
            _nominalAccountSDAO = nominalAccountSDAO ?? throw new ArgumentNullException("nominalAccountSDAO");
        }

        protected override bool InternalValidate(TraderDTO objectToValidate)
        {
            bool isOk = true;

            // SageObject must already hold a trade ledger Trader; the cast throws if it holds
            // another type.
            var trader = (Sage.Accounting.TradeLedger.Trader)objectToValidate.SageObject;

            // Trader details
            isOk &= PopulateTradingDetails(trader, objectToValidate);
            // The non-short-circuiting &= keeps later stages running after a false, so messages
            // from every stage are collected in one pass.
            isOk &= PopulateAnalysisCode(trader, objectToValidate);
            isOk &= PopulateDefaultNominalAccount(trader, objectToValidate);

            return isOk;
        }

        /// <summary>
        /// Each check is independent: a failure adds a message and clears the result, but the
        /// remaining fields are still checked and set.
        /// </summary>
        private bool PopulateTradingDetails(Sage.Accounting.TradeLedger.Trader trader, TraderDTO copyFrom)
        {
            bool isOk = true;

            // The code is looked up by name with trailing spaces removed. FindTaxCode also assigns
            // the tax code to the trader when it differs, so a valid code is applied at this step.
            if (!string.IsNullOrEmpty(copyFrom.DefaultTaxCode) && !FindTaxCode(trader, copyFrom.DefaultTaxCode.TrimEnd()))
            {
                this.AddMessage("TradingValidator.InvalidTaxCode", copyFrom.DefaultTaxCode);
                isOk = false;
            }

            if (copyFrom.TaxNumber != null)
            {
                // A value that the trader refuses leaves it unchanged, and the exception's text is
                // reported through the Generic message, failing validation.
                try
                {
                    trader.TaxRegistrationCode = copyFrom.TaxNumber;
                }
                catch (Exception ex)
                {
                    this.AddMessage("Generic", ex.Message);
                    isOk = false;
                }
            }

            if (copyFrom.MonthsToKeepTransactions != null)
            {
                // The accepted range is 0 to 36 inclusive. For example, 40 is reported with the
                // text 40 and the trader keeps its old value, while 12 is stored as a short.
                if (copyFrom.MonthsToKeepTransactions.Value < 0 || copyFrom.MonthsToKeepTransactions.Value > 36)
                {
                    this.AddMessage("TradingValidator.TransactionFor", copyFrom.MonthsToKeepTransactions.GetValueOrDefault(0).ToString());
                    isOk = false;
                }
                else
                {
                    trader.MonthsToKeepTransactions = (Int16)copyFrom.MonthsToKeepTransactions.Value;
                }
            }

            if (!string.IsNullOrWhiteSpace(copyFrom.OrderPriority))
            {
                // Exactly one letter is accepted; Length > 1 short-circuits before the conversion,
                // so AB is rejected without being converted and 1 fails the letter test.
                if (copyFrom.OrderPriority.Length > 1 || !Char.IsLetter(Conversions.ToChar(copyFrom.OrderPriority)))
                {
                    this.AddMessage("TradingValidator.InvalidOrderPriority", copyFrom.OrderPriority);
                    isOk = false;
                }
                else
                {
                    // A single lowercase letter such as b is stored as B.
                    trader.OrderPriority = copyFrom.OrderPriority.TrimEnd().ToUpper();
                }
            }

            return isOk;
        }

        /// <summary>
        /// A slot that allows overtype accepts any value. Otherwise the value must equal one of the
        /// analysis code's predefined values, with null on either side compared as empty text.
        /// </summary>
        protected internal bool ValidateAnalysisCode(Sage.Accounting.TradeLedger.Trader trader, AnalysisCodeMapping mapping, string analysisCodeValue)
        {
            if (mapping.AnalysisCode.AllowOvertype)
                return true;

            return mapping.AnalysisCode.Values.Cast<AnalysisCodeValue>().Any(analysisCode => (analysisCode.Value ?? "") == (analysisCodeValue ?? ""));
        }

        /// <summary>
        /// Walks slots 1 to 20, pairing each numbered analysis code on the DTO with the trader's
        /// mapping for that slot. A null DTO value leaves the slot untouched, while a blank value
        /// can fail the mandatory check and is otherwise written.
        /// </summary>
        private bool PopulateAnalysisCode(Sage.Accounting.TradeLedger.Trader trader, TraderDTO copyFrom)
        {
            bool isOk = true;
            // The switch below reassigns this value for each slot, so no value carries over from
            // one slot to the next.
            string analysisCodeValue = string.Empty;

            var analysisCodes = copyFrom.AnalysisCodesDTO;

            // Materialised once so each slot's lookup searches the same list.
            var accountMapping = trader.AnalysisCodeMappings.Cast<AnalysisCodeMapping>().ToList();
            for (int slotIndex = 1; slotIndex <= 20; slotIndex++)
            {
                switch (slotIndex)
                {
                    case 1:
                        analysisCodeValue = analysisCodes.AnalysisCode1;
                        break;
                    case 2:
                        analysisCodeValue = analysisCodes.AnalysisCode2;
                        break;
                    case 3:
                        analysisCodeValue = analysisCodes.AnalysisCode3;
                        break;
                    case 4:
                        analysisCodeValue = analysisCodes.AnalysisCode4;
                        break;
                    case 5:
                        analysisCodeValue = analysisCodes.AnalysisCode5;
                        break;
                    case 6:
                        analysisCodeValue = analysisCodes.AnalysisCode6;
                        break;
                    case 7:
                        analysisCodeValue = analysisCodes.AnalysisCode7;
                        break;
                    case 8:
                        analysisCodeValue = analysisCodes.AnalysisCode8;
                        break;
                    case 9:
                        analysisCodeValue = analysisCodes.AnalysisCode9;
                        break;
                    case 10:
                        analysisCodeValue = analysisCodes.AnalysisCode10;
                        break;
                    case 11:
                        analysisCodeValue = analysisCodes.AnalysisCode11;
                        break;
                    case 12:
                        analysisCodeValue = analysisCodes.AnalysisCode12;
                        break;
                    case 13:
                        analysisCodeValue = analysisCodes.AnalysisCode13;
                        break;
                    case 14:
                        analysisCodeValue = analysisCodes.AnalysisCode14;
                        break;
                    case 15:
                        analysisCodeValue = analysisCodes.AnalysisCode15;
                        break;
                    case 16:
                        analysisCodeValue = analysisCodes.AnalysisCode16;
                        break;
                    case 17:
                        analysisCodeValue = analysisCodes.AnalysisCode17;
                        break;
                    case 18:
                        analysisCodeValue = analysisCodes.AnalysisCode18;
                        break;
                    case 19:
                        analysisCodeValue = analysisCodes.AnalysisCode19;
                        break;
                    case 20:
                        analysisCodeValue = analysisCodes.AnalysisCode20;
                        break;
                }

                var localIdx = slotIndex;
                // The mapping whose SlotIndex matches this slot, or null when the trader has none
                // for it.
                var mapping = accountMapping.FirstOrDefault(x => x.SlotIndex == localIdx);

                // Only an existing trader fails this check, and only when the value is present but
                // blank. A null value or a new trader skips it. For example, a blank slot 3 on an
                // existing trader reports Analysis3.
                if (mapping != null && mapping.IsMandatory && analysisCodeValue != null && analysisCodeValue.TrimEnd() == string.Empty && !copyFrom.IsNew)
                {
                    this.AddMessage("MandatoryAnalysisCodeException", string.Format("Analysis{0}", localIdx));
                    isOk = false;
                }


                // A mapping with non-blank Configured text accepts values. Without one, any
                // non-blank value is reported as CannotUseAnalysisCode, but isOk is not cleared
                // for it.
                if (mapping != null && !string.IsNullOrWhiteSpace(mapping.Configured))
                {
                    if (analysisCodeValue != null)
                    {
                        // Blank values skip the lookup and go to the else branch, so they are
                        // written to the trader as given.
                        if (!string.IsNullOrWhiteSpace(analysisCodeValue) && !ValidateAnalysisCode(trader, mapping, analysisCodeValue))
                        {
                            AddMessage("InvalidAnalysisCode", new[] { slotIndex.ToString(), analysisCodeValue });
                            isOk = false;
                        }
                        else
                        {
                            if (!mapping.IsMandatory)
                                trader.SetAnalysisValueByPropertyName(mapping.PropertyName, String.Empty);

                            // The DTO text is written as given, without trimming.
                            trader.SetAnalysisValueByPropertyName(mapping.PropertyName, analysisCodeValue);
                        }
                    }
                }
                else
                {
                    if (analysisCodeValue != null && !string.IsNullOrWhiteSpace(analysisCodeValue))
                    {
                        AddMessage("CannotUseAnalysisCode", new[] { slotIndex.ToString(), analysisCodeValue });
                    }
                }
            }


            return isOk;
        }
        /// <summary>
        /// Queries nominal codes that match the account number, department and cost centre exactly.
        /// It returns the first match's specification, or null when nothing matches.
        /// </summary>
        protected internal NominalSpecification FindNominalSpecification(string accountReference, string costCentre, string department)
        {
            NominalCodes nominals = NominalCodesFactory.Factory.CreateNew();
            nominals.Query.Filters.Add(new Sage.ObjectStore.Filter("AccountNumber", accountReference));
            nominals.Query.Filters.Add(new Sage.ObjectStore.Filter("DepartmentCode", department));
            nominals.Query.Filters.Add(new Sage.ObjectStore.Filter("CostCentreCode", costCentre));
            nominals.Find();

            if (nominals.First == null)
                return null;
            return nominals.First.NominalSpecification;
        }
        private bool PopulateDefaultNominalAccount(Sage.Accounting.TradeLedger.Trader trader, TraderDTO copyFrom)
        {
            // DefaultNominalCode is dereferenced without a check; a null AccountReference leaves
            // the trader's default nominal unchanged and passes.
            if (copyFrom.DefaultNominalCode.AccountReference == null)
                return true;
            var defaultNominalCode = copyFrom.DefaultNominalCode;

            // Null cost centre and department are set to empty on the DTO itself, so the Trim
            // calls below cannot hit null and callers see empty text afterwards.
            if (copyFrom.DefaultNominalCode.CostCentre == null)
                copyFrom.DefaultNominalCode.CostCentre = String.Empty;

            if (copyFrom.DefaultNominalCode.Department == null)
                copyFrom.DefaultNominalCode.Department = String.Empty;

            // All three being blank after trimming means the nominal is cleared. The trader gets a
            // blank specification, any exception from that assignment is swallowed, and the stage
            // passes.
            if (String.IsNullOrEmpty(defaultNominalCode.AccountReference.Trim()) && String.IsNullOrEmpty(defaultNominalCode.CostCentre.Trim()) && String.IsNullOrEmpty(defaultNominalCode.Department.Trim()))
            {
                try
                {
                    trader.DefaultNominalCode = NominalSpecificationFactory.Factory.CreateBlank();
                }
                catch (Exception)
                {
                }
                return true;
            }

            // The lookup runs only when the values differ from the trader's current ones, with
            // nulls compared as empty. The account reference is trimmed at both ends, but cost
            // centre and department only at the end. For example, account 4000 with matching cost
            // centre and department skips the lookup.
            if ((trader.DefaultNominalAccountNumber ?? "") != ((defaultNominalCode.AccountReference.Trim() ?? "")) || (trader.DefaultNominalCostCentre ?? "") != ((defaultNominalCode.CostCentre.TrimEnd() ?? "")) || (trader.DefaultNominalDepartment ?? "") != ((defaultNominalCode.Department.TrimEnd() ?? "")))
            {
                try
                {
                    // The lookup is passed the untrimmed values. A null result is reported as
                    // invalid, and a lookup or assignment that throws through the Generic message.
                    var nominalCode = _nominalAccountSDAO.GetNominalSpecification(defaultNominalCode.AccountReference, defaultNominalCode.CostCentre, defaultNominalCode.Department);

                    if (nominalCode == null)
                    {
                        this.AddMessage("InvalidNominalCode", defaultNominalCode.AccountReference);
                        return false;
                    }

                    trader.DefaultNominalCode = nominalCode;
                }
                catch (Exception ex)
                {
                    this.AddMessage("Generic", ex.Message);
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// Looks up a tax code by exact Name and returns false when none is found. Otherwise it
        /// assigns the code as the trader's default when the names differ, with nulls compared as
        /// empty, and returns true. A successful check therefore also changes the trader.
        /// </summary>
        protected internal bool FindTaxCode(Sage.Accounting.TradeLedger.Trader trader, string taxCodeValue)
        {
            TaxCodes taxCode = TaxCodesFactory.Factory.CreateNew();
            taxCode.Query.Filters.Add(new Sage.ObjectStore.Filter("Name", taxCodeValue));
            taxCode.Find();

            if (taxCode.First == null)
                return false;
            if (taxCode.First != null)
            {
                if ((trader.DefaultTaxCode.Name ?? "") != ((taxCode.First.Name ?? "")))
                {
                    trader.DefaultTaxCode = taxCode.First;
                }
            }

            return true;
        }
    }
}
