using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.StockTransfers.Server.Validation
{
    /// <summary>
    /// Supplies the transfer's source location to the base warehouse check through GetLocation; the
    /// group copies StockItem into it before it runs.
    /// </summary>
    public class StockCodeLocationValidator : StockCodeWarehouseValidator
    {
        public StockCodeLocationValidator(IWarehouseSDAO WarehouseSDAO) : base(WarehouseSDAO) { }

        public override LocationDto GetLocation(StockTransferDTO transfer)
        {
            return transfer.StockLocation;
        }
    }
    /// <summary>
    /// Same base check as StockCodeLocationValidator, but GetLocation returns the destination
    /// location instead of the source.
    /// </summary>
    public class StockCodeTransferredToValidator: StockCodeWarehouseValidator
    {
        public StockCodeTransferredToValidator(IWarehouseSDAO WarehouseSDAO) : base(WarehouseSDAO) { }

        public override LocationDto GetLocation(StockTransferDTO transfer)
        {
            return transfer.TransferredTo;
        }
    }

    /// <summary>
    /// Runs the validators over each transfer in a fixed dependency order, where a later check runs
    /// only if the checks whose data it needs have passed for that transfer.
    /// </summary>
    public class StockTransferListValidatorGroup: S200DTOValidatorGroup
    {
        private BatchSerialValidator BatchSerialValidator;
        private StockCodeValidator StockCodeValidator;
        private TransferredToValidator TransferredToValidator;
        private StockLocationValidator StockLocationValidator;
        private StockCodeLocationValidator StockCodeLocationValidator;
        private StockCodeTransferredToValidator StockCodeTransferredToValidator;
        private SageValidator SageValidator;
        private QuantityValidator QuantityValidator;
        private TraceableSerialQuantityValidator TraceableSerialQuantityValidator;

        /// <summary>
        /// One-based position of the current transfer, used only in the progress text.
        /// </summary>
        private int _counter;

        /// <summary>
        /// Outcome of each validator for the current transfer. A validator that was skipped has no
        /// entry, and AllTrue treats a missing entry as a failure.
        /// </summary>
        private readonly Dictionary<IDTOValidator, bool> _results = new Dictionary<IDTOValidator, bool>();

        public StockTransferListValidatorGroup(
            BatchSerialValidator BatchSerialValidator,
            StockCodeValidator StockCodeValidator,
            TransferredToValidator TransferredToValidator,
            StockLocationValidator StockLocationValidator,
            StockCodeLocationValidator StockCodeLocationValidator,
            StockCodeTransferredToValidator StockCodeTransferredToValidator,
            SageValidator SageValidator,
            QuantityValidator QuantityValidator,
            TraceableSerialQuantityValidator TraceableSerialQuantityValidator
            )
        {
            this.BatchSerialValidator = BatchSerialValidator;
            this.StockCodeValidator = StockCodeValidator;
            this.TransferredToValidator = TransferredToValidator;
            this.StockLocationValidator = StockLocationValidator;
            this.StockCodeLocationValidator = StockCodeLocationValidator;
            this.StockCodeTransferredToValidator = StockCodeTransferredToValidator;
            this.SageValidator = SageValidator;
            this.QuantityValidator = QuantityValidator;
            this.TraceableSerialQuantityValidator = TraceableSerialQuantityValidator;
        }

        /// <summary>
        /// The validation order is built inside InternalValidate for each transfer, not taken from
        /// this list.
        /// </summary>
        protected override List<IDTOValidator> Validators
        {
            get { return null; }
        }

        /// <summary>
        /// Returns false if any check on any transfer failed. With FastValidate it returns at the
        /// first failure; otherwise it checks every transfer so that all messages are gathered.
        /// </summary>
        protected override bool InternalValidate(BusinessDTO validationContext)
        {
            var result = true;
            // The context must be a StockTransferBaseDTO whose StockTransferList is a
            // List<StockTransferDTO>; otherwise the casts throw.
            var transferList = (List<StockTransferDTO>)((StockTransferBaseDTO)validationContext).StockTransferList;

            _counter = 0;
            var count = transferList.Count;

            foreach (var transfer in transferList)
            {
                // Cleared for each transfer so that results never carry over, and because
                // Dictionary.Add would throw on a validator already recorded for the previous
                // transfer.
                _results.Clear();
                _counter++;

                // Both StockLocation and TransferredTo must be non-null here, because their
                // Warehouse is read before any validator runs.
                SetProgress(string.Format("Validating transfer {0} from {1} to {2} ({3}/{4})", transfer.StockCode, transfer.StockLocation.Warehouse, transfer.TransferredTo.Warehouse, _counter, count));

                // These three checks need no data from another validator, so they always run.
                var commonValidators = new List<IDTOValidator>
                {
                    StockCodeValidator,
                    StockLocationValidator,
                    TransferredToValidator
                };

                foreach (var validator in commonValidators)
                {
                    var commonResult = validator.Validate(transfer);
                    _results.Add(validator, commonResult);

                    if (!commonResult)
                    {
                        result = false;
                        if (FastValidate) return result;
                    }
                }

                // StockCodeValidator loads the StockItem that the quantity checks need, so these
                // checks run only after it passes.
                if (AllTrue(StockCodeValidator))
                {
                    QuantityValidator.StockItem = StockCodeValidator.StockItem;
                    TraceableSerialQuantityValidator.StockItem = StockCodeValidator.StockItem;
                    // Both quantity checks run before the combined test, so each one records its
                    // result and messages even if the other fails.
                    var qtyResult = QuantityValidator.Validate(transfer);
                    _results.Add(QuantityValidator, qtyResult);
                    var traceableResult = TraceableSerialQuantityValidator.Validate(transfer);
                    _results.Add(TraceableSerialQuantityValidator, traceableResult);

                    if (!qtyResult || !traceableResult)
                    {
                        result = false;
                        if (FastValidate) return result;
                    }
                }

                // The source-location check needs both a resolved stock item and a valid source
                // location.
                if (AllTrue(StockCodeValidator, StockLocationValidator))
                {
                    StockCodeLocationValidator.StockItem = StockCodeValidator.StockItem;

                    var stockCodeLocationValidators = new List<IDTOValidator>
                    {
                        StockCodeLocationValidator
                    };

                    foreach (var validator in stockCodeLocationValidators)
                    {
                        var commonResult = validator.Validate(transfer);
                        _results.Add(validator, commonResult);

                        if (!commonResult)
                        {
                            result = false;
                            if (FastValidate) return result;
                        }
                    }
                }

                // BatchSerialValidator needs the BinItem found by StockCodeLocationValidator. For
                // example, if StockLocationValidator fails, StockCodeLocationValidator is never
                // run and has no entry, so AllTrue returns false and this step is skipped.
                if (AllTrue(StockCodeLocationValidator, StockCodeValidator))
                {
                    BatchSerialValidator.StockItem = StockCodeValidator.StockItem;
                    BatchSerialValidator.FromBinItem = StockCodeLocationValidator.BinItem;

                    var batchIssueValidators = new List<IDTOValidator>
                    {
                        BatchSerialValidator
                    };

                    foreach (var validator in batchIssueValidators)
                    {
                        var commonResult = validator.Validate(transfer);
                        _results.Add(validator, commonResult);

                        if (!commonResult)
                        {
                            result = false;
                            if (FastValidate) return result;
                        }
                    }
                }

                if (AllTrue(StockCodeValidator, TransferredToValidator))
                {
                    var stockCodeTransferredToValidators = new List<IDTOValidator>
                    {
                        StockCodeTransferredToValidator
                    };
                    // StockItem is set after the list is built but before Validate runs, which is
                    // the only order that matters here.
                    StockCodeTransferredToValidator.StockItem = StockCodeValidator.StockItem;

                    foreach (var validator in stockCodeTransferredToValidators)
                    {
                        var commonResult = validator.Validate(transfer);
                        _results.Add(validator, commonResult);

                        if (!commonResult)
                        {
                            result = false;
                            if (FastValidate) return result;
                        }
                    }
                }

                // SageValidator runs last and only when every step that depends on the earlier
                // ones has passed. In effect, that means every earlier check for this transfer
                // passed.
                if (AllTrue(StockCodeLocationValidator, StockCodeTransferredToValidator, 
                    QuantityValidator, TraceableSerialQuantityValidator,
                    BatchSerialValidator
                    ))
                {
                    var issueValidators = new List<IDTOValidator>
                    {
                        SageValidator
                    };

                    foreach (var validator in issueValidators)
                    {
                        var commonResult = validator.Validate(transfer);
                        _results.Add(validator, commonResult);

                        if (!commonResult)
                        {
                            result = false;
                            if (FastValidate) return result;
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Returns false at the first validator that is missing from _results or that recorded
        /// false. With no arguments it returns true.
        /// </summary>
        private bool AllTrue(params IDTOValidator[] vals)
        {
            foreach (var validator in vals)
            {
                if (!_results.TryGetValue(validator, out var result))
                {
                    return false;
                }
                
                if (!result) return false;
            }
            return true;
        }

    }

    /// <summary>
    /// Rejects detail lines of traceable items whose quantity is not exactly 0 or 1.
    /// </summary>
    public class TraceableSerialQuantityValidator : Sage200.Server.Validation.DTOValidatorBase<StockTransferDTO>
    {
        /// <summary>
        /// Must be set before Validate is called, as the group does from StockCodeValidator. It is
        /// read without a null check.
        /// </summary>
        public StockItem StockItem { get; set; }

        protected override bool InternalValidate(StockTransferDTO transfer)
        {
            var result = true;

            // Items that are not of the Traceable type pass without their details being examined.
            if (StockItem.TraceableType == TraceableTypeEnum.Traceable)
            {
                var invalidQuantity =
                    transfer.StockTransferDetailList.Where(d => d.Quantity.Value != 0 && d.Quantity.Value != 1);

                foreach (var detail in invalidQuantity)
                {
                    // MessageParameters is replaced for each offending detail, ahead of that
                    // detail's AddMessage call. For example, serial S1 with quantity 2 gives the
                    // parameters [S1, "2"]. Every bad detail adds its own message.
                    MessageParameters = new[] { detail.BatchSerialNumber, detail.Quantity.ToString() }.ToList();
                    AddMessage("InvalidQuantity");
                    result = false;
                }
            }

            return result;
        }
    }
}
