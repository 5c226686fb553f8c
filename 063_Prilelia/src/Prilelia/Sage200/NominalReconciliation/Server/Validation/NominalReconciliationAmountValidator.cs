/*
 * Checks each reconciliation item against the posted transaction it names. All listed transactions
 * for the DTO's nominal code are fetched in one SDAO call. Then, for each item, the amount from
 * FetchAllocatedAmount for that transaction and session is read, and three checks follow: the
 * signs of the allocated and outstanding amounts against the transaction's goods value, the
 * outstanding amount, and whether old plus new allocation fit within the goods value. The first
 * failing item adds one message and ends validation.
 */
namespace Prilelia.Sage200.NominalReconciliation.Server.Validation
{
    using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
    using Prilelia.Sage200.Server.Validation;
    using System;
    using System.Collections.Generic;
    using Prilelia.Sage200.Finance.Types.Browse;

    public class NominalReconciliationAmountValidator : DTOValidatorBase<NominalReconciliationDTO>
    {
        private INominalReconciliationSDAO _NominalReconciliationSDAO;

        /// <summary>
        /// A null SDAO throws ArgumentNullException at construction, so InternalValidate can use
        /// the field without a check.
        /// </summary>
        public NominalReconciliationAmountValidator(INominalReconciliationSDAO nominalReconciliationSDAO)
        {
            if (nominalReconciliationSDAO == null)
            {
                throw new ArgumentNullException("nominalReconciliationSDAO");
            }

            _NominalReconciliationSDAO = nominalReconciliationSDAO;
        }
        
        protected override bool InternalValidate(NominalReconciliationDTO objectToValidate)
        {
            NLTransactionsDataServiceArgs dataServiceArgs =
                new NLTransactionsDataServiceArgs(
                    new Finance.Server.Types.NominalCodeDTO(objectToValidate.AccountReference, objectToValidate.Department, objectToValidate.CostCentre),
                    new List<string>()
                        {// Load details with included allocation amount                          
                            "OutstandingAmount"
                        })
                {
                    // Starts empty so the loop below can fill it with one ID per item, in item
                    // order.
                    TransactionIDsToDownload = new List<long>()
                };
            // Build the list of transactions to fetch and validate
            foreach (NominalReconciliationDetailDTO nominalReconciliationDetailDTO in
                objectToValidate.NominalReconciliationItemList)
            {
                // Every item must carry a TransactionID, because a null one throws
                // InvalidOperationException here.
                dataServiceArgs.TransactionIDsToDownload.Add(nominalReconciliationDetailDTO.TransactionID.Value);
            }
            // Fetch the transactions
            dataServiceArgs.ShowFullyAllocatedTransactions = true;
            var nominalTransactions = _NominalReconciliationSDAO
                .GetPostedTransactionsAndOutstanding(dataServiceArgs);

            // Validate the transactions
            foreach (NominalReconciliationDetailDTO nominalReconciliationDetailDTO in
                objectToValidate.NominalReconciliationItemList)
            {
                // Find returns null when no posted transaction has the listed ID, and the item is
                // then rejected.
                var transaction = nominalTransactions.Find(x =>
                    x.TransactionID == nominalReconciliationDetailDTO.TransactionID.Value);
                if (transaction == null)
                {
                    // A listed transaction that the fetch did not return is reported under the
                    // outstanding-amount message key.
                    AddMessage("NominalReconciliationDetailValidator.InvalidOutstandingAmount", nominalReconciliationDetailDTO.TransactionID.ToString());
                    return false;
                }

                // Queried once per item for this transaction and the DTO's SessionID. Below, the
                // result is added to the goods value and compared with the item's
                // OutstandingAmount, then used in the size check.
                var allocatedAmount = _NominalReconciliationSDAO.FetchAllocatedAmount(transaction.TransactionID, objectToValidate.SessionID);
                // Validate the signs for a credit transaction
                if (nominalReconciliationDetailDTO.Credit > 0 && transaction.GoodsValueInBaseCurrency < 0 && nominalReconciliationDetailDTO.AllocatedAmount != 0)
                {
                    // Credit case: a negative goods value together with a positive Credit on the
                    // item. A zero allocation skips these sign checks.
                    if (nominalReconciliationDetailDTO.AllocatedAmount < 0)
                    {
                        AddMessage("NominalReconciliationDetailValidator.InvalidCreditAllocatedAmount", nominalReconciliationDetailDTO.TransactionID.ToString());
                        return false;
                    }
                    if (nominalReconciliationDetailDTO.OutstandingAmount > 0)
                    {
                        AddMessage("NominalReconciliationDetailValidator.InvalidCreditOutstandingAmount", nominalReconciliationDetailDTO.TransactionID.ToString());
                        return false;
                    }
                }
                // Validate the signs for a debit transaction
                if (transaction.GoodsValueInBaseCurrency > 0 && nominalReconciliationDetailDTO.AllocatedAmount != 0)
                {
                    // Debit case, entered for any positive goods value with a non-zero allocation:
                    // the allocation must not be positive and the outstanding amount must not be
                    // negative.
                    if (nominalReconciliationDetailDTO.AllocatedAmount > 0)
                    {
                        AddMessage("NominalReconciliationDetailValidator.InvalidDebitAllocatedAmount", nominalReconciliationDetailDTO.TransactionID.ToString());
                        return false;
                    }
                    if (nominalReconciliationDetailDTO.OutstandingAmount < 0)
                    {
                        AddMessage("NominalReconciliationDetailValidator.InvalidDebitOutstandingAmount", nominalReconciliationDetailDTO.TransactionID.ToString());
                        return false;
                    }
                }
                // Example: a goods value of 100 and a FetchAllocatedAmount result of -40 require
                // the item's OutstandingAmount to be exactly 60. Any other value fails.
                if (transaction.GoodsValueInBaseCurrency + allocatedAmount != nominalReconciliationDetailDTO.OutstandingAmount)
                {
                    AddMessage("NominalReconciliationDetailValidator.InvalidOutstandingAmount", nominalReconciliationDetailDTO.TransactionID.ToString());
                    return false;
                }
                
                // Then validate the allocate amounts 
                if (Math.Abs(allocatedAmount) + Math.Abs(nominalReconciliationDetailDTO.AllocatedAmount.Value) > Math.Abs(transaction.GoodsValueInBaseCurrency.Value))
                {
                    // Sizes are compared without signs. Goods 100, prior allocation -40 and new
                    // allocation -60 give 40 + 60 = 100 and pass. A new allocation of -70 gives
                    // 110 and fails here.
                    AddMessage("NominalReconciliationDetailValidator.InvalidAllocateAmount", nominalReconciliationDetailDTO.TransactionID.ToString());
                    return false;
                }
            }
            // Reached only when every item passed, which includes an empty item list.
            return true;
        }
    }
}
