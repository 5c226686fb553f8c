/*
 * Validates one cash book receipt detail line and builds the Sage nominal item that stands for it
 * on the header's bank instrument. InternalValidate skips project lines and adds a bank charge for
 * a foreign-currency bank. It then appends a nominal item, resolves its nominal account, and
 * copies the amount checks, reference, narrative, date and analysis code onto it. Lookups go
 * through the nominal account and transaction analysis SDAOs, and each failed lookup records a
 * named message through AddMessage. Only a fully successful line has the new item stored in its
 * SageObject, where DetailGrossAmountValidator casts it back.
 */
using System;
using System.Linq.Expressions;
using Prilelia.DTO.Base.Enums;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.CashBook;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.NominalLedger;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    public class CBReceiptDetailValidator : DTOWarningValidator<CBReceiptDetailDTO>
    {
        private readonly INominalAccountSDAO _nominalAccountSDAO;
        private readonly INominalTransactionAnalysisSDAO _nominalTransactionAnalysisSDAO;

        public CBReceiptDetailValidator(IValidatorServiceAggregate validatorServiceAggregate, INominalAccountSDAO nominalAccountSDAO, INominalTransactionAnalysisSDAO nominalTransactionAnalysisSDAO)
            : base(validatorServiceAggregate)
        {
            _nominalAccountSDAO = nominalAccountSDAO;
            _nominalTransactionAnalysisSDAO = nominalTransactionAnalysisSDAO;
        }

        /// <summary>
        /// A line with a project code returns true at once and leaves SageObject unset. Otherwise
        /// the steps run in a fixed order: the bank charge comes first, then the nominal item,
        /// whose specification must be set before PopulateItem fills in the rest.
        /// </summary>
        protected override bool InternalValidate(CBReceiptDetailDTO objectToValidate)
        {
            #region "Project Line" Check
            if (!String.IsNullOrWhiteSpace(objectToValidate.ProjectAccountingDTO.ProjectCode))
                return true;
            #endregion

            // The header's SageObject must already hold a BankSettlementJournalInstrument, or this
            // cast throws. A null value fails on the property access in the next step.
            var bankInstrument = (BankSettlementJournalInstrument)objectToValidate.CBCommonDTO.SageObject;

            if (!bankInstrument.IsBankCurrencyTheBaseCurrency)
            {
                // A charge is added only when the bank currency differs from the base currency and
                // the line has a BankCharges value. A base-currency bank ignores BankCharges here.
                if (objectToValidate.BankCharges.HasValue)
                {
                    //Not in base currency, we should add the bank charge.
                    BankSettlementNominalCharge bankSettlementNominalCharge = bankInstrument.AddBankCharge();

                    if (!AddBankCharges(objectToValidate, bankSettlementNominalCharge))
                        return false;
                }
            }


            // The new item is appended to the bank instrument's item collection before any lookup.
            // It is handed to the DTO only when every later step succeeds.
            var nominalInsturument = (NominalSettlementJournalInstrumentItem)bankInstrument.NominalSettlementJournalInstrumentItems.AddNew();

            if (!FindAndSetNominalSpecification(objectToValidate, nominalInsturument))
                return false;

            bool isValid = true;

            if (!PopulateItem(nominalInsturument, objectToValidate, bankInstrument))
                isValid = false;

            //put on placeholder
            if (isValid)
                objectToValidate.SageObject = nominalInsturument;

            return isValid;
        }

        /// <summary>
        /// The charge posts to the line's own nominal account, because it resolves the same
        /// NominalAccountDTO. A failed lookup returns false after FindNominalSpecification has
        /// already recorded the message. The narrative is copied only from a non-blank Description.
        /// </summary>
        private bool AddBankCharges(CBReceiptDetailDTO cbReceiptDetailDto, BankSettlementNominalCharge instrument)
        {

            NominalSpecification nominalSpecification = FindNominalSpecification(cbReceiptDetailDto);
            if (nominalSpecification == null)
                return false;

            instrument.NominalSpecification = nominalSpecification;


            if (cbReceiptDetailDto.BankCharges.HasValue)
                instrument.Amount = cbReceiptDetailDto.BankCharges.Value;

            if (!String.IsNullOrWhiteSpace(cbReceiptDetailDto.Description))
                instrument.Narrative = cbReceiptDetailDto.Description;


            return true;
        }

        private bool FindAndSetNominalSpecification(CBReceiptDetailDTO copyFrom, NominalSettlementJournalInstrumentItem instrument)
        {
            NominalSpecification nominalSpecification = FindNominalSpecification(copyFrom);
            if (nominalSpecification == null)
                return false;

            instrument.NominalSpecification = nominalSpecification;

            return true;
        }

        /// <summary>
        /// Turns the account reference, cost centre and department into a NominalSpecification, or
        /// returns null. A blank reference gives AccountReferenceRequired. Null cost centre and
        /// department are replaced with empty strings on the DTO itself, so they also appear as
        /// empty strings in the InvalidAccountReference message arguments.
        /// </summary>
        private NominalSpecification FindNominalSpecification(CBReceiptDetailDTO cbReceiptDetailDto)
        {
            var financialNominalAccountDto = cbReceiptDetailDto.NominalAccountDTO;

            if (String.IsNullOrWhiteSpace(financialNominalAccountDto.AccountReference))
            {
                AddMessage("AccountReferenceRequired", source: null);
                return null;
            }
            if (financialNominalAccountDto.CostCentre == null)
                financialNominalAccountDto.CostCentre = String.Empty;

            if (financialNominalAccountDto.Department == null)
                financialNominalAccountDto.Department = String.Empty;

            NominalSpecification nominalSpecification = _nominalAccountSDAO.GetNominalSpecification(financialNominalAccountDto.AccountReference, financialNominalAccountDto.CostCentre, financialNominalAccountDto.Department);

            if (nominalSpecification == null)
            {
                AddMessage("InvalidAccountReference",
                    new[] { financialNominalAccountDto.AccountReference, financialNominalAccountDto.CostCentre,
                    financialNominalAccountDto.Department });
                return null;
            }

            return nominalSpecification;
        }

        /// <summary>
        /// The amount checks depend on the nullable IsNonVatable. When it is true, a gross amount
        /// is required and a goods amount is refused. When it is true or null, goods and gross
        /// cannot both be given. When it is false, nothing is checked. Every check runs before
        /// returning, so all messages appear together. For example, true with goods 100 and gross
        /// 120 records both CannotUseGrossAndGoodsAmountTogether and GoodAmountEnteredInNonVatable.
        /// </summary>
        private bool PopulateItem(NominalSettlementJournalInstrumentItem nominalInsturument,
            CBReceiptDetailDTO copyFrom,
            BankSettlementJournalInstrument bankSettlementJournalInstrument)
        {
            bool isValid = true;


            if (copyFrom.CBCommonDTO.IsNonVatable == true)
            {
                if (!copyFrom.GrossAmount.HasValue)
                {
                    AddMessage("GrossAmountShouldNotBeBlank", source: null);
                    isValid = false;
                }
            }

            if (copyFrom.CBCommonDTO.IsNonVatable != false)
            {
                if (copyFrom.GoodsAmount.HasValue)
                {
                    if (copyFrom.GrossAmount.HasValue)
                    {
                        AddMessage("CannotUseGrossAndGoodsAmountTogether", source: null);
                        isValid = false;
                    }
                }
            }

            if (copyFrom.CBCommonDTO.IsNonVatable == true)
            {
                if (copyFrom.GoodsAmount.HasValue)
                {
                    AddMessage("GoodAmountEnteredInNonVatable", source: null);
                    isValid = false;
                }
            }

            // An amount error stops here, so nothing is copied onto the item for that line.
            if (!isValid)
                return isValid;


            // Blank line values fall back to header values: Description takes the narrative and
            // Reference takes the cheque number. The fallback is written back to the DTO as well
            // as to the item.
            if (String.IsNullOrWhiteSpace(copyFrom.Description))
            {
                if (!String.IsNullOrWhiteSpace(copyFrom.CBCommonDTO.Narrative))
                    copyFrom.Description = copyFrom.CBCommonDTO.Narrative;
            }

            if (String.IsNullOrWhiteSpace(copyFrom.Reference))
            {
                if (!String.IsNullOrWhiteSpace(copyFrom.CBCommonDTO.ChequeNo))
                    copyFrom.Reference = copyFrom.CBCommonDTO.ChequeNo;
            }




            if (!String.IsNullOrWhiteSpace(copyFrom.Reference))
                nominalInsturument.InstrumentNo = copyFrom.Reference;

            if (!String.IsNullOrWhiteSpace(copyFrom.Description))
                nominalInsturument.Narrative = copyFrom.Description;

            // The transaction date also falls back to the header date, and the DTO keeps the
            // copied value.
            if (!copyFrom.TransactionDate.HasValue)
                copyFrom.TransactionDate = copyFrom.CBCommonDTO.TransactionDate;

            if (copyFrom.TransactionDate.HasValue)
            {
                // An Ex10179Exception raised while setting InstrumentDate is caught and ignored.
                // The item keeps its previous date and validation carries on.
                try
                {
                    nominalInsturument.InstrumentDate = copyFrom.TransactionDate.Value;
                }
                catch (Ex10179Exception)
                {
                }
            }

            // isValid must be true at this point because of the earlier return, so the analysis
            // code check alone decides the result.
            isValid = FindAndSetAnalysisCodeCode(nominalInsturument, copyFrom);

            
           
            return isValid;
        }

        /// <summary>
        /// A blank analysis code is accepted and nothing is set. Otherwise the code must resolve
        /// through the SDAO, and then the code string itself is copied onto the item.
        /// </summary>
        private bool FindAndSetAnalysisCodeCode(NominalSettlementJournalInstrumentItem instrument, CBReceiptDetailDTO copyFrom)
        {
            if (String.IsNullOrWhiteSpace(copyFrom.TransactionAnalysisCode))
                return true;

            NominalTransactionAnalysis nominalTransactionAnalysis = _nominalTransactionAnalysisSDAO.GetNominalTransactionAnalysis(copyFrom.TransactionAnalysisCode);

            if (nominalTransactionAnalysis == null)
            {
                AddMessage("InvalidTransactionCode", source: null);
                return false;
            }

            instrument.TransactionAnalysisCode = copyFrom.TransactionAnalysisCode;

            return true;
        }
    }
}
