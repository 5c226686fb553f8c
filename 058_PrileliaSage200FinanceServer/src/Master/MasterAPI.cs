/*
 * Provides generic server-side handling for master records: loading persistent objects by code,
 * downloading DTOs, printing and, in the derived generic class, validating and saving a batch.
 * Validation runs each item through one shared DTOValidatorGroup and raises start and end events
 * around it. Saving takes one of two paths. Either each item is validated and committed in its own
 * transaction as it comes, or the whole batch is validated first and then written in one
 * transaction. Every item's Sage object and lock are disposed once it has been handled, and
 * InvokeGC is called every 500 cleanups counted since OnStartProcess.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Enums;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Types.Interfaces;
using Sage.Accounting.Exceptions.Commercials;
using Sage.Accounting.PersistentObjects;
using Sage.Common.ProgrammingByContract;
using Sage.ObjectStore;
using Sage.ObjectStore.Criteria.Evaluators;

namespace Prilelia.Sage200.Finance.Server.Master
{
    [DataContract]
    public abstract class MasterServerAPI<TDTO> : S200BusinessAPI, IMasterAPI<TDTO> where TDTO : MasterDTO
    {
        private readonly IMasterDAO<TDTO> MasterDAO;
        /// <summary>
        /// May be null. PrintItems then runs the Sage report itself instead of delegating.
        /// </summary>
        readonly Prilelia.Sage200.Types.IPrintingService _printingService;
        /// <summary>
        /// InternalSave sets TotalItemCount from the batch's child count, and each successful
        /// SaveSingleItemWithHandle adds one to ProcessedItemCount. Both feed the progress message.
        /// </summary>
        [IgnoreDataMember]
        protected int ProcessedItemCount;
        [IgnoreDataMember]
        protected int TotalItemCount;
        /// <summary>
        /// Counts CleanSingleItem calls since the last OnStartProcess.
        /// </summary>
        int _gcCounter;

        /// <summary>
        /// Returning null for a code makes GetItems throw for that code.
        /// </summary>
        protected abstract PersistentObject GetData(string code);
        public abstract ResultList Delete(List<string> codes);

        public MasterServerAPI(IAPIServiceAggregate apiServiceAggregate, IMasterDAO<TDTO> masterDAO, Prilelia.Sage200.Types.IPrintingService printingService) : base(apiServiceAggregate)
        {
            MasterDAO = masterDAO ?? throw new ArgumentNullException(nameof(masterDAO));
            _printingService = printingService;
        }

        /// <summary>
        /// The group parameter is the Code, or the Reference when the Code is blank. For example,
        /// Code "" with Reference "R1" gives "R1". It uses the same rule and group message id as
        /// SetGroupBase, so save errors group with validation messages.
        /// </summary>
        protected ErrorMessageDTO ErrorMessageForSageException(Exception ex, MasterDTO dto)
        {
            var error = new ErrorMessageDTO();
            error.MessageId = "Generic";
            error.Parameters = new[] { ex.Message };
            error.SourceId = dto.SourceId;
            error.GroupBaseParameters = new[] { string.IsNullOrWhiteSpace(dto.Code) ? dto.Reference : dto.Code };
            error.GroupMessageID = "MasterCodeProcessing";
            return error;
        }

        protected virtual void CleanUp(MasterBaseDTO baseDTO, bool disposeLock)
        {
            foreach (MasterDTO dto in baseDTO.Items) CleanSingleItem(dto, disposeLock);
        }
        protected void OnStartProcess()
        {
            _gcCounter = 0;
        }
        /// <summary>
        /// Disposes the Sage object, disposes the active lock only when disposeLock is true, then
        /// raises the cleanup event. The finally block counts the call whatever happened.
        /// </summary>
        protected virtual void CleanSingleItem(MasterDTO dto, bool disposeLock)
        {
            try
            {
                // Nulling after disposal means a second cleanup of the same DTO skips these
                // objects.
                if (dto.SageObject != null)
                {
                    ((IDisposable)dto.SageObject).Dispose();
                    dto.SageObject = null;
                }
                if (disposeLock && dto.SageActiveLock != null)
                {
                    ((IDisposable)dto.SageActiveLock).Dispose();
                    dto.SageActiveLock = null;
                }
                RaiseCleanupObjectsEvent(CurrentModule, Prilelia.Sage200.Server.Types.Interfaces.CleanupType.AfterSetDirtytFalse, dto);
            }
            catch (Exception)
            { }
            finally
            {
                _gcCounter++;
                // For example, the 500th and 1000th cleanups since OnStartProcess call InvokeGC.
                if (_gcCounter % 500 == 0)
                    InvokeGC();
            }
        }

        /// <summary>
        /// Resets registered instances and checks enquiry rights first. It then loads codes in
        /// order, and the first code without data aborts the whole call with an exception.
        /// </summary>
        public virtual List<PersistentObject> GetItems(List<string> codes)
        {
            RegisterInstancesAndReset();
            if (!ModuleAccessCheck.CanEnquire()) throw new Prilelia.Sage200.Server.Types.Sage200AccessException("You cannot view the data..");

            List<PersistentObject> PersistentObjectList = new List<PersistentObject>();
            foreach (var code in codes)
            {
                PersistentObject data = GetData(code);
                if (data == null) throw new Exception("Invalid item " + code);
                PersistentObjectList.Add(data);
            }
            return PersistentObjectList;
        }

        public virtual IEnumerable<TDTO> Downloads(MasterDataServiceArgs masterDataServiceArgs)
        {
            return MasterDAO.GetDTOs(masterDataServiceArgs);
        }

        /// <summary>
        /// A subclass has to supply a non-blank name, otherwise PrintItems returns false before
        /// loading anything.
        /// </summary>
        protected virtual string PrintCriteriaName { get; private set; }
        /// <summary>
        /// Returns true for a null or empty list, throws for a blank layout, and returns false when
        /// no criteria name is set or nothing loads.
        /// </summary>
        public virtual bool PrintItems(List<string> items, string useLayout)
        {
            if (items == null || items.Count == 0)
                return true;

            if (string.IsNullOrWhiteSpace(useLayout))
                throw new ArgumentNullException(nameof(useLayout));

            // Removes every '#', not just the leading one. For example, "#A#B" becomes "AB".
            if (useLayout.StartsWith("#"))
                useLayout = useLayout.Replace("#", string.Empty);

            if (string.IsNullOrWhiteSpace(PrintCriteriaName))
                return false;

            // Loading also enforces enquiry rights and throws on an unknown code, so printing
            // stops before any report starts.
            var PersistentObjectList = GetItems(items);
            if (PersistentObjectList == null || PersistentObjectList.Count == 0)
                return false;

            if (_printingService != null)
            {
                // Only the codes and the layout go to the printing service.
                var parameterObject = new CommonPrintObject() { DocumentNos = items, Layout = useLayout };
                return _printingService.PrintReport(CurrentModule, parameterObject, string.Empty);
            }
            else
            {
                try
                {
                    // Fallback path. AddCriteria fills the criteria from the loaded objects, then
                    // the report prints directly using the layout as its file name.
                    var report = Sage.Accounting.Application.ReportingService.CreateReport();
                    var criteria = new Sage.Accounting.Reporting.Criteria();
                    AddCriteria(criteria, PersistentObjectList);
                    report.FileName = useLayout;
                    report.OutputMode = Sage.Accounting.Reporting.OutputModeEnum.Print;
                    report.Criteria = criteria;
                    report.Run();
                    return true;
                }
                finally
                {
                    // Disposes every loaded object whether the report ran or threw.
                    if (PersistentObjectList != null)
                    {
                        for (var i = 0; i <= PersistentObjectList.Count - 1; i++)
                        {
                            PersistentObjectList[i].Dispose();
                            PersistentObjectList[i] = null;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Adds nothing by default, so an override is what limits the report to the loaded items.
        /// </summary>
        protected virtual void AddCriteria(Sage.Accounting.Reporting.Criteria criteria, List<PersistentObject> items)
        {

        }
    }

    /// <summary>
    /// Generic Base class to simplify master record interface design and save and validation logic
    /// </summary>
    [DataContract]
    public abstract class MasterServerAPI<TBaseDTO, TDTO> : MasterServerAPI<TDTO>
        where TBaseDTO : MasterBaseDTO
        where TDTO : MasterDTO
    {
        /// <summary>
        /// One validator group is shared by all items. ValidationMode and the group parameters are
        /// overwritten on it per batch and per item, so items are validated one after another.
        /// </summary>
        readonly DTOValidatorGroup _singleValidatorGroup;

        /// <summary>
        /// Runs inside a transaction opened by the caller. Sage accounting and precondition
        /// exceptions it throws become batch errors in SaveSingleItemWithHandle.
        /// </summary>
        protected abstract void SaveSingleItem(TBaseDTO baseDTO, TDTO dto);

        public MasterServerAPI(IAPIServiceAggregate apiServiceAggregate, IMasterDAO<TDTO> masterDAO, DTOValidatorGroup singleValidatorGroup, Prilelia.Sage200.Types.IPrintingService printingService) :
            base(apiServiceAggregate, masterDAO, printingService)
        {
            _singleValidatorGroup = singleValidatorGroup ?? throw new ArgumentNullException(nameof(singleValidatorGroup));
        }

        /// <summary>
        /// Resets the cleanup counter and validates. Outcomes stay on the items, and the same batch
        /// object is returned.
        /// </summary>
        protected override MainBusinessDTO InternalValidate(MainBusinessDTO batchDTO, ValidationMode validationMode)
        {
            OnStartProcess();
            InternalValidateAllItems((TBaseDTO)batchDTO, validationMode);
            return batchDTO;
        }

        public override MainBusinessDTO InternalSave(MainBusinessDTO batchDto)
        {
            try
            {
                OnStartProcess();
                var DTO = (TBaseDTO)batchDto;

                ProcessedItemCount = 0;
                TotalItemCount = DTO.Children.Count;
                // On the immediate path, each item is validated and committed alone, so one bad
                // item does not stop the rest. Otherwise every item must pass full validation
                // before anything is written.
                if (DTO.SavedValidatedImmediately)
                {
                    SaveUsingOneItemPerTransaction(DTO);
                }
                else
                {
                    if (InternalValidateAllItems(DTO, ValidationMode.Full))
                        SaveUsingManyItemsPerTransaction(DTO);
                }
                return batchDto;
            }
            finally
            {
                // Cleans every item, including locks, even when saving threw. Items already
                // cleaned are skipped by the null checks in CleanSingleItem.
                CleanUp((TBaseDTO)batchDto, true);
            }
        }

        /// <summary>
        /// Commit happens only if every dirty, valid item saved. Unchanged or invalid items are
        /// skipped rather than treated as failures.
        /// </summary>
        void SaveUsingManyItemsPerTransaction(TBaseDTO baseDTO)
        {
            using (var trans = new PersistentObjectTransaction())
            {
                foreach (MasterDTO item in baseDTO.Items)
                    if (item.IsDirty & item.IsValid)
                    {
                        // The first failing item ends the loop, and later items are not attempted.
                        if (!SaveSingleItemWithHandle(baseDTO, (TDTO)item))
                        {
                            // The transaction is rolled back, so no item stays marked saved.
                            foreach (MasterDTO dto in baseDTO.Items) dto.IsSaved = false;
                            return;
                        }
                    }
                trans.Commit();
                // After the commit, every item is disposed and unlocked, whether it was saved or
                // skipped.
                foreach (MasterDTO dto in baseDTO.Items) CleanSingleItem(dto, true);
            }
        }

        void SaveUsingOneItemPerTransaction(TBaseDTO baseDto)
        {
            RegisterInstancesAndReset();
            var ItemCount = 0;
            var ErrorCount = 0;
            // For example, item 3 of 10 with 1 saved so far and 1 error shows "Processing:3/10",
            // then "Changed:1,Errors:1" on the next line.
            string MSGFORMAT = "Processing:{0}/{1}" + System.Environment.NewLine + "Changed:{2},Errors:{3}";

            foreach (MasterDTO item in baseDto.Items)
            {
                var dto = (TDTO)item;
                ItemCount++;
                EventPublisher.Publish(new ShowProgressEvent(string.Format(MSGFORMAT, ItemCount, TotalItemCount, ProcessedItemCount, ErrorCount)));
                // Because cleanImmediately is false, a valid item keeps its Sage object and lock
                // for the save. An invalid item has already been cleaned inside the validation
                // call.
                if (InternalValidateSingleItem(dto, false))
                {
                    if (dto.IsDirty & dto.IsValid)
                        using (var trans = new PersistentObjectTransaction())
                        {
                            // A failed save is left uncommitted. It adds to ErrorList, not
                            // ErrorCount, because ErrorCount counts only validation failures.
                            if (SaveSingleItemWithHandle(baseDto, dto))
                            {
                                trans.Commit();
                            }
                        }
                }
                else
                {
                    ErrorCount++;
                }

                // Each item is released after its turn, whatever the outcome.
                CleanSingleItem(dto, true);
            }
        }
        /// <summary>
        /// Returns false with no error entry when RaiseSaveStartEvent returns false. Sage
        /// accounting and precondition exceptions become an ErrorList entry and a false result, and
        /// any other exception propagates. On success it marks IsSaved, counts the item and raises
        /// the end event.
        /// </summary>
        protected virtual bool SaveSingleItemWithHandle(TBaseDTO baseDTO, TDTO dto)
        {
            try
            {
                if (!RaiseSaveStartEvent(CurrentModule, dto))
                    return false;
                SaveSingleItem(baseDTO, dto);
                Logger.Info(LogMessage(dto.Code + " " + dto.Reference + " saved."));
                dto.IsSaved = true;
                ProcessedItemCount++;
                RaiseSaveEndEvent(CurrentModule, dto);
                return true;
            }
            catch (Sage.Accounting.Exceptions.SageAccountingException sdexc)
            {
                baseDTO.ErrorList.Add(ErrorMessageForSageException(sdexc, dto));
                return false;
            }
            catch (PreconditionException spcexc)
            {
                baseDTO.ErrorList.Add(ErrorMessageForSageException(spcexc, dto));
                return false;
            }
        }

        /// <summary>
        /// In Full mode, validation stops at the first invalid item and the whole batch is cleaned.
        /// In other modes every item is checked and cleaned straight after its check, and the
        /// result says whether all passed.
        /// </summary>
        protected virtual bool InternalValidateAllItems(TBaseDTO baseDTO, ValidationMode validationMode)
        {
            RegisterInstancesAndReset();
            var Result = true;
            try
            {
                // The mode is set on the shared group before any item is validated.
                _singleValidatorGroup.ValidationMode = validationMode;
                foreach (MasterDTO item in baseDTO.Items)
                {
                    if (!InternalValidateSingleItem(item, validationMode != ValidationMode.Full))
                    {
                        Result = false;
                        if (validationMode == ValidationMode.Full)
                            return false;
                    }
                }
                return Result;
            }
            catch (Exception)
            {
                Result = false;
                throw;
            }
            finally
            {
                // Also runs when validation threw in Full mode, because Result was set to false
                // before the rethrow.
                if (!Result && validationMode == ValidationMode.Full)
                    CleanUp(baseDTO, true);
            }
        }

        /// <summary>
        /// Returns false without validating when RaiseValidationStartEvent returns false. Otherwise
        /// it marks the item Awaiting, sets this item's group parameters and stores the verdict in
        /// IsValid.
        /// </summary>
        protected bool InternalValidateSingleItem(MasterDTO dto, bool cleanImmediately)
        {
            Logger.Info(LogMessage("Validating for " + dto.Code + " Reference:" + dto.Reference));
            var Result = false;
            try
            {
                if (!RaiseValidationStartEvent(CurrentModule, dto))
                    return false;
                dto.UpdateStatus = UpdateStatusEnum.Awaiting;
                SetGroupBase(dto);
                Result = _singleValidatorGroup.Validate(dto);
                dto.IsValid = Result;
                RaiseValidationEndEvent(CurrentModule, dto);
                return Result;
            }
            catch (Exception)
            {
                Result = false;
                throw;
            }
            finally
            {
                // Failed or vetoed items are always cleaned, and passing items are cleaned only
                // when cleanImmediately is true.
                if (!Result | cleanImmediately)
                    CleanSingleItem(dto, true);
            }
        }

        /// <summary>
        /// Uses the same Code-or-Reference rule as ErrorMessageForSageException, so messages for
        /// one record share a group.
        /// </summary>
        protected virtual void SetGroupBase(MasterDTO masterRecordDTO)
        {
            _singleValidatorGroup.GroupBaseParameters = new[] { (string.IsNullOrWhiteSpace(masterRecordDTO.Code) ? masterRecordDTO.Reference : masterRecordDTO.Code) };
            _singleValidatorGroup.GroupMessageID = "MasterCodeProcessing";
        }
    }

    /// <summary>
    /// Fixes the validation mode at construction. Factory is a delegate type for creating a group
    /// for a given mode.
    /// </summary>
    public abstract class MasterDTOValidatorGroup : S200DTOValidatorGroup
    {
        protected MasterDTOValidatorGroup(ValidationMode validationMode)
            : base()
        {
            ValidationMode = validationMode;
        }

        public delegate MasterDTOValidatorGroup Factory(ValidationMode mode);
    }
}
