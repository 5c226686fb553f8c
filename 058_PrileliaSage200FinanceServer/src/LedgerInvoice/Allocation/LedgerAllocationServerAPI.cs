using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Enums;
using Prilelia.Sage200.Finance.Server.Helper;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types;
using Sage.Accounting.TradeLedger;
using Sage.Common.DataAccess;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation
{
    /// <summary>
    /// Base for ledger allocation APIs; TBank groups cash items (THeader) whose allocation detail
    /// lines are TDetail.
    /// </summary>
    public abstract class LedgerAllocationServerAPI<TBank,THeader,TDetail>
        : LedgerAllocationServerAPIBase, ILedgerAllocationAPI
        where TBank : BankAllocationBaseDTO
        where THeader : TraderAllocationDTO
        where TDetail: AllocationDetailDTO
    {
        /// <summary>Raised while the API works, with the text of the step it has reached.</summary>
        public event EventHandler<API.Types.Interfaces.ProgressEventArgs> Progress;


        #region Fields

        // Validators
        private readonly LedgerAllocationValidatorGroup<TBank> _ledgerAllocationValidatorGroup;
        private readonly IDTOValidator _autoAllocationValidators;

        // Dao's
        private readonly IBankSDAO _bankSDAO;
        private readonly IPrintingService _printingService;

        #endregion
        #region Not Implemented Interface Methods

        public abstract List<string> IgnorableCriterias { get; }
        #endregion

        #region Constructor

        /// <summary>
        /// The SDAO and validator group are cast to concrete types, so any other implementation
        /// fails here with an InvalidCastException rather than later.
        /// </summary>
        protected LedgerAllocationServerAPI(IAPIServiceAggregate apiServiceAggregate,
            ILedgerAllocationSDAO ledgerAllocationSDAO,
            IBankSDAO bankSDAO, IDTOValidatorGroup autoAllocationValidators, IDTOValidatorGroup ledgerAllocationValidatorGroup,IPrintingService printingService)
            : base(apiServiceAggregate, (LedgerAllocationSDAO)ledgerAllocationSDAO)
        {
            _bankSDAO = bankSDAO ?? throw new ArgumentNullException("bankSDAO");
            _autoAllocationValidators = autoAllocationValidators ?? throw new ArgumentNullException("autoAllocationValidators");
            // A null group passes the cast and is then caught by the null check; a non-null group
            // of the wrong type throws InvalidCastException instead.
            _ledgerAllocationValidatorGroup = ((LedgerAllocationValidatorGroup<TBank>)ledgerAllocationValidatorGroup) ?? throw new ArgumentNullException("ledgerAllocationValidatorGroup");
            // May be null; Print then falls back to running the Sage report directly through
            // ReportHelper.
            _printingService = printingService;
        }
        #endregion
        #region Save Logic

        /// <summary>
        /// Saving goes through validation in Save mode, which allocates and commits only when every
        /// validator passes.
        /// </summary>
        public override MainBusinessDTO InternalSave(MainBusinessDTO batchDTO)
        {
            InternalValidate(batchDTO, ValidationMode.Save);
            return batchDTO;
        }
        /// <summary>
        /// Each item is disposed in its own try so one failing Dispose does not stop the rest from
        /// being released.
        /// </summary>
        protected override void InternalCleanUp(MainBusinessDTO mainBusinessDTO, bool disposeLock)
        {
            foreach (BankAllocationBaseDTO root in mainBusinessDTO.Children)
            {
                foreach (TraderAllocationDTO head in root.CashItems)
                {
                    try
                    {
                        if (head.SageObject != null)
                            ((BusinessObject)((TradingAllocationAdjustment)head.SageObject)).Dispose();
                        if (disposeLock && head.SageActiveLock != null)
                            ((MetaDataObject)((Sage.Accounting.Common.ActiveLock)head.SageActiveLock)).Dispose();
                    }
                    catch (Exception)
                    {
                        // Errors are swallowed so cleanup from the finally in InternalValidate
                        // never masks the original exception.
                        continue;
                    }
                }
            }
        }


        #endregion

        #region Validate Logic

        /// <summary>
        /// Runs in both Validate and Save modes; only Save with a good result allocates and
        /// commits, otherwise the transaction is disposed uncommitted.
        /// </summary>
        protected override MainBusinessDTO InternalValidate(MainBusinessDTO baseDTO, ValidationMode validationMode)
        {
            RegisterInstancesAndReset();
            try
            {
                _ledgerAllocationValidatorGroup.ValidationMode = validationMode;

                // Sage 200 objects are generated with new entries even during validation, so wrap the validation in a transaction
                using (PersistentObjectTransaction transaction = new PersistentObjectTransaction())
                {


                    // A handler returning false stops processing; the finally still runs cleanup.
                    if (!RaiseValidationStartEvent(CurrentModule, baseDTO))
                        return baseDTO;

                    // any 200 objects that are returned (Sage validation) are created and will do other checks as a result of create/modify
                    bool goodValidation = _ledgerAllocationValidatorGroup.Validate(baseDTO);

                    // to ensure that the validation result to modify the additional sage objects and do any other required validation
                    RaiseValidationEndEvent(CurrentModule, baseDTO);

                    if (goodValidation && validationMode == ValidationMode.Save)
                    {
                        // A cancelled save start leaves the transaction uncommitted, so nothing
                        // created during validation persists.
                        if (!RaiseSaveStartEvent(CurrentModule,baseDTO ))
                            return baseDTO;
                        FinalAllocate(baseDTO); //allocate
                                // this does a whole lot of standard Sage Processing (Normally the magic doesn't occur until official
                                // invoice save and Sage Journalize), However the Sage Allocate method does the above
                        transaction.Commit(); // after all validations are done there is normal Sage Save that is not standard Prilelia processing, but
                        // needed for the allocation to save the TransactionAllocation's
                        RaiseSaveEndEvent(CurrentModule, baseDTO);
                    }
                }
                return baseDTO;
            }
            finally
            {
                // Locks are always released here, whether the call saved, failed validation or
                // threw.
                CleanUp(baseDTO, true);
            }
        }

        #endregion
        #region AutoAllocation

        /// <summary>
        /// Runs inside the open transaction; throwing aborts the commit in InternalValidate.
        /// </summary>
        private void FinalAllocate(MainBusinessDTO  batchDTO)
        {
           // Set when any cash item has a created Sage object or allocation adjustment; a batch
           // with neither throws.
           bool oneAllocation = false; //ensure the is atleast one allocation
            foreach (TBank bank in batchDTO.Children)//get the banks
                foreach (THeader cashItem in bank.CashItems) //get te cash items
                {
                    if (cashItem.SageObject != null) //check if the are created
                        oneAllocation = true;
                    if (cashItem.SageAllocationObject != null) //get the created allocation adjust
                    {
                        oneAllocation = true;
                        ((TradingAllocationAdjustment)cashItem.SageAllocationObject).Allocate(); //Do the actual allocation and save. Only done after validation cos of no rollback
                    }
                    // A cash item with a receipt or an allocation is saved, and so is its bank.
                    if (cashItem.SageObject != null || cashItem.SageAllocationObject != null)
                        cashItem.IsSaved = bank.IsSaved = true;

                }
            if (!oneAllocation)
                throw new Exception("No allocation found to save");
        }

        #endregion
        #region GET and Validation Methods

        public List<BankDTO> GetBanks()
        {
            RegisterInstancesAndReset();
            return _bankSDAO.GetBanks();
        }

        #endregion
        #region Auto Allocation Methods
        /// <summary>
        /// Only runs the auto-allocation validators over each cash item; the same object is
        /// returned, changed in place.
        /// </summary>
        public override IMainBusinessObject AutoAllocate(IMainBusinessObject itemToAllocate)
        {
            RegisterInstancesAndReset();
            foreach (BankAllocationBaseDTO bank in ((IEditableBusinessObject)itemToAllocate).Children)
            {
                foreach(THeader head in bank.CashItems)
                    _autoAllocationValidators.Validate(head);
            }
            return itemToAllocate;
        }
        #endregion
        #region Print functions
        public virtual string KeyCriteria { get; private set; }

        /// <summary>
        /// Returns true without printing when no bank codes are given.
        /// </summary>
        public bool Print(List<string> bankCodes, string useLayout)
        {

            if (bankCodes == null || bankCodes.Count  == 0)
                return true;
            if (_printingService != null)
            {
                var commonPrintObject = new CommonPrintObject()
                {
                    DocumentNos = bankCodes,
                    Layout = useLayout
                };
             // An injected printing service takes precedence over the local Sage report path.
             return  _printingService.PrintReport(CurrentModule, commonPrintObject, "");
            }
            var helper = new ReportHelper();
            var items = new List<Object>();
            foreach (string temp in bankCodes)
                items.Add(temp);
            return helper.PrintItems(items,
                useLayout,
                (criteria, sageItems) =>
                {
                    // The bank codes become the values of the KeyCriteria criterion, so the report
                    // is filtered to those banks.
                    Sage.Accounting.Reporting.Criterion key = criteria.Add();
                    key.Name = KeyCriteria;
                    var banksToPrint = new List<Object>();
                    foreach(string temp in bankCodes)
                        banksToPrint.Add(temp);
                    key.Values = banksToPrint.ToArray();
                    List<string> ignoreCriteria = IgnorableCriterias;

                    // Criteria named by IgnorableCriterias are added with no values so the layout
                    // does not filter on them.
                    helper.AddBlankCriterion(criteria, ignoreCriteria);
                }
            );
        }
        #endregion
    }
}
