/*
 * Provides the shared base for spreadsheet modules that save, validate and browse sheet data
 * through a business API. Each step becomes an event on the shared event publisher, so that a UI
 * or a non-interactive run can answer it. A save goes from SaveBatch into InternalSaveBatch, which
 * hands AttemptSave or AttemptSaveWithSplit to the services object. Each batch then loops in
 * AttemptSaveSubBatch until no unanswered warning remains, and the outcome is written back to the
 * sheet and reported. Validation runs through InternalValidateBatch with IsValidationMode set, so
 * BusinessWarningHandler stays silent. Browsing needs RightClickMenuItems to store the current
 * range and offsets in fields that CreateBrowseObject later reads.
 */
using Autofac.Events;
using Prilelia.API.Types;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Menu;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Plugin;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Excelerator.UI;
using Prilelia.Excelerator.UI.Helpers;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Linq;
using WarningEventArgs = Prilelia.DTO.Base.WarningEventArgs;

namespace Prilelia.Excelerator.Core
{
	/// <summary>
	/// Handles browse events from the container so that data retrieval and population inside a
	/// browse are re-published as fetch events; subclasses supply the program name, the saved
	/// message and the sheet update after a save.
	/// </summary>
	public abstract class ExceleratorBase : IHandleEvent<IBrowseEvent>
	{
		public readonly ISpreadsheetAPI SpreadsheetAPI;
		private readonly IFileSaveProvider FileSaveProvider;
		protected readonly ISpreadsheetIOAPI SpreadsheetIOAPI;

		public readonly IRangeGroupStatusCache RangeGroupStatusCache;
		public readonly IExcelMetaDataCache ExcelMetaDataCache;
		protected readonly ICompanyNameProvider CompanyNameProvider;
		protected readonly IAddExcelBrowseMetaData AddExcelBrowseMetaData;

		protected readonly IEventPublisher EventPublisher;

		protected readonly ExceleratorServicesBase ExceleratorServicesBase;
		protected readonly RangeStatusValidator RangeStatusValidator;
		/// <summary>
		/// Set once in the constructor and passed to every save delegate in AttemptSaveSubBatch.
		/// </summary>
		private IBusinessAPI _businessAPI;
		/// <summary>
		/// Makes the demo-licence alert appear at most once for the life of this instance.
		/// </summary>
		private bool _demoWarningGiven;
		public readonly IOptionsConfigurationService OptionsConfigurationService;
		private bool _nonInteractiveMode;

		/// <summary>
		/// True only while OnFastEntry runs; CreateBrowseObject combines it with the spreadsheet's
		/// own fast-entry check.
		/// </summary>
		protected bool IsFastEntry;
		protected bool _ignoreFastEntry;
		/// <summary>
		/// CurrentExcelMeta, OffsetInBrowseRange and OffsetsAndRowsSelected are written by
		/// RightClickMenuItems and read later by CreateBrowseObject, so a browse depends on that
		/// call having run first for the current selection.
		/// </summary>
		protected ExcelMetaDataField CurrentExcelMeta;
		/// <summary>
		/// Updated only when exactly one offset is selected; with several selected it keeps its
		/// earlier value.
		/// </summary>
		protected int OffsetInBrowseRange;
		/// <summary>
		/// Each tuple comes straight from the range lookup; the first item is the offset used for
		/// browsing.
		/// </summary>
		protected List<(int, int)> OffsetsAndRowsSelected;

		protected static readonly ILog log = LogManager.GetLogger("Logger");
		protected static readonly ILog Logger = LogManager.GetLogger("Logger");

		protected abstract string ProgramName { get; }

		public event UpdateAfterSaveEventHandler UpdateAfterSave;

		abstract protected void UpdateSheetAfterSave(IMainBusinessObject batchDTO);

		abstract protected string SavedMessage(IMainBusinessObject result);

		/// <summary>
		/// Receives true while a browse object is built and shown, and false once it is done.
		/// </summary>
		public virtual Action<bool> SwitchFastEntryHandler { get; set; }

		public ExceleratorBase(IExceleratorBaseServiceAggregate serviceAggregate)
		{
			// The business API is checked first because the licensing hook below needs it; every
			// other service throws ArgumentNullException when missing.
			Ensure.IsNotNull(nameof(serviceAggregate.BusinessAPI), serviceAggregate.BusinessAPI);

			_businessAPI = serviceAggregate.BusinessAPI;

			// Only APIs that also implement the licensing interface get the callback, which shows
			// the demo alert once.
			if (serviceAggregate.BusinessAPI is ILicencingAPI)
			{
				((ILicencingAPI)serviceAggregate.BusinessAPI).DemoLicenceExceeded = () => DemoLicenceExceeded();
			}

			SpreadsheetAPI = serviceAggregate.SpreadsheetAPI ?? throw new ArgumentNullException(nameof(serviceAggregate.SpreadsheetAPI));

			FileSaveProvider = serviceAggregate.FileSaveProvider ?? throw new ArgumentNullException(nameof(serviceAggregate.FileSaveProvider));
			SpreadsheetIOAPI = serviceAggregate.SpreadsheetIOAPI ?? throw new ArgumentNullException(nameof(serviceAggregate.SpreadsheetIOAPI));
			RangeStatusValidator = serviceAggregate.RangeStatusValidator ?? throw new ArgumentNullException(nameof(serviceAggregate.RangeStatusValidator));

			RangeGroupStatusCache = serviceAggregate.RangeGroupStatusCache ?? throw new ArgumentNullException(nameof(serviceAggregate.RangeGroupStatusCache));
			ExcelMetaDataCache = serviceAggregate.ExcelMetaDataCache ?? throw new ArgumentNullException(nameof(serviceAggregate.ExcelMetaDataCache));
			CompanyNameProvider = serviceAggregate.CompanyNameProvider ?? throw new ArgumentNullException(nameof(serviceAggregate.CompanyNameProvider));
			AddExcelBrowseMetaData = serviceAggregate.AddExcelBrowseMetaData ?? throw new ArgumentNullException(nameof(serviceAggregate.AddExcelBrowseMetaData));
			EventPublisher = serviceAggregate.EventPublisher ?? throw new ArgumentNullException(nameof(serviceAggregate.EventPublisher));

			ExceleratorServicesBase = serviceAggregate.ExceleratorServicesBase ?? throw new ArgumentNullException(nameof(serviceAggregate.ExceleratorServicesBase));
			OptionsConfigurationService = serviceAggregate.OptionsConfigurationService ?? throw new ArgumentNullException(nameof(serviceAggregate.OptionsConfigurationService));
		}

		public IBusinessAPI BusinessAPI
		{
			get
			{
				return _businessAPI;
			}
		}

		protected void DebugLog(string message, Exception ex)
		{
			((null == Logger) ? null : Logger)?.Debug(message, ex);
		}

		protected void DebugLog(string message)
		{
			DebugLog(message, null);
		}

		protected void TraceLog(string message)
		{
			((null == Logger) ? null : Logger)?.Debug(message);
		}

		protected void ShowProgress(string message)
		{
			EventPublisher.Publish(new ShowProgressEvent(message));
		}

		protected void HideProgress()
		{
			EventPublisher.Publish(new ShowProgressEvent());
		}

		protected bool CancelProcessing { get; private set; }

		protected bool IsValidationMode { get; set; } = false;

		/// <summary>
		/// During validation the handler does nothing, so warnings raised by a validation call
		/// neither move the selection nor cancel. Outside validation it selects the warning's
		/// source, asks the UI, and sets CancelProcessing when the user does not continue;
		/// AttemptSaveSubBatch reads that flag after each save call.
		/// </summary>
		public virtual void BusinessWarningHandler(WarningEventArgs args)
		{
			if (!IsValidationMode)
			{
				SelectError(args.WarningData);
				EventPublisher.Publish(new BusinessWarningUIEvent(args));
				if (!args.ContinueSelected)
				{
					CancelProcessing = true;
				}
			}
		}

		protected void RaiseConfirmationEvent(DisplayConfirmationEvent args)
		{
			EventPublisher?.Publish(args);
		}

		protected void HandleAlert(string message)
		{
			EventPublisher?.Publish(new InformationEvent(message, "https://help.prilelia.example"));
		}

		protected void HandleAlert(string message, string helpPage)
		{
			EventPublisher?.Publish(new InformationEvent(message, helpPage));
		}

		protected void HandleAppException(Exception appExcep)
		{
			EventPublisher.Publish(new AppExceptionEvent(appExcep));
		}

		public void StartFastEntry()
		{
			// ValidateRanges already shows any range errors, so fast entry simply does not start
			// while any exist.
			if (ValidateRanges().Any())
				return;

			SpreadsheetAPI.StartFastEntry();
			// Removing the handler before adding it keeps a single subscription even when
			// StartFastEntry is called twice in a row.
			SpreadsheetAPI.ValueEnteredEvent -= OnFastEntry;
			SpreadsheetAPI.ValueEnteredEvent += OnFastEntry;
		}

		public void StopFastEntry()
		{
			SpreadsheetAPI.StopFastEntry();

			SpreadsheetAPI.ValueEnteredEvent -= OnFastEntry;
		}

		public virtual bool SupportPreviousRanges { get; set; }

		public void EnterOptions()
		{
			InternalEnterOptions();
		}

		/// <summary>
		/// Returns true only when the options dialog reports a result, and only then announces that
		/// metadata state has changed so listeners can reload.
		/// </summary>
		protected virtual bool InternalEnterOptions()
		{
			var evnt = new ShowOptionEntryEvent(OptionsConfigurationService, $"{ProgramName} Options", OptionsHelpPage);
			EventPublisher.Publish(evnt);
			if (evnt.Result)
			{
				EventPublisher.Publish(new MetaDataStateChangeEvent());
				return true;
			}
			return false;
		}

		/// <summary>
		/// Range errors are shown through an event unless NonInteractiveMode is set, and they are
		/// returned in either case so callers can stop early on a non-empty list.
		/// </summary>
		public virtual IList<ErrorMessageDTO> ValidateRanges()
		{
			var rangeErrors = RangeStatusValidator.ValidateRanges();
			if (!NonInteractiveMode && rangeErrors.Count > 0)
			{
				DisplayRangeValidationErrors(rangeErrors);
			}
			return rangeErrors;
		}

		/// <summary>
		/// Explicit method to call range validation without UI. Primarily for use in testing.
		/// </summary>
		/// <returns>
		/// List of Range errors (if any)
		/// </returns>
		public virtual IList<ErrorMessageDTO> ValidateRangesNoUI()
		{
			return RangeStatusValidator.ValidateRanges();
		}

		protected void DisplayRangeValidationErrors(List<ErrorMessageDTO> rangeErrors)
		{
			var validateResultEvent = new RangeValidationResultsEvent(rangeErrors, ValidationHelpPage);
			EventPublisher.Publish(validateResultEvent);
		}

		protected virtual void UpdateSheetAfterValidation(MainBusinessDTO batchDTO)
		{
		}

		protected virtual IMainBusinessObject BusinessDTO { get; set; }

		/// <summary>
		/// The cache is reset when forceLoad is true or when it holds no data yet; otherwise the
		/// cached status is returned as it stands.
		/// </summary>
		private RangeGroupStatusDTO LoadRangeStatus(bool forceLoad = false)
		{
			if (forceLoad || RangeGroupStatusCache.GetData() == null)
			{
				RangeGroupStatusCache.ResetRangeStatus();
			}

			return RangeGroupStatusCache.GetData();
		}

		protected virtual bool AllowToSaveFileAfterPost
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Moves the sheet selection to the error. A SourceId that is missing or not an integer selects
		/// nothing. A named property is selected only when its range is one cell. With row 0 and a
		/// DTO type, the range named by the first parameter is selected; otherwise the row is
		/// selected.
		/// </summary>
		public virtual void SelectError(ErrorMessageDTO selectedError)
		{
			int rowNum;
			// A null SourceId gives a null string, which fails the parse, so such errors select
			// nothing.
			if (!int.TryParse(selectedError.SourceId?.ToString(), out rowNum))
			{
				// error.SourceId might contain '#' character
				return;
			}

			// A named property takes priority over row selection, even when the row number also
			// parses.
			if (!string.IsNullOrWhiteSpace(selectedError.ErrorneousProperty))
			{
				var rngStatus = RangeGroupStatusCache.GetData();
				var propertyName = new PropertyName(selectedError.ErrorneousProperty);
				if (rngStatus.PropertyExists(propertyName) && rngStatus.StatusList[selectedError.ErrorneousProperty].RangeSize == 1)
				{
					SpreadsheetIOAPI.SelectRange(propertyName);
				}
			}
			else if (rowNum == 0 && selectedError.DtoType != null && selectedError.Parameters.Any())
			{
				PropertyName propertyName = new PropertyName(selectedError.DtoType, selectedError.Parameters[0]);
				SpreadsheetIOAPI.SelectRange(propertyName);
			}
			else
			{
				SpreadsheetIOAPI.SelectLineOnSheet(rowNum);
			}
		}

		// For non-interactive/batch mode, set to true, default on the UI is false
		public bool NonInteractiveMode
		{
			get
			{
				return _nonInteractiveMode;
			}
			// Every assignment publishes the new mode, even when the value has not changed.
			set
			{
				_nonInteractiveMode = value;
				EventPublisher.Publish(new NonInteractiveModeEvent(value));
			}
		}

		protected virtual string SaveConfirmationMessage
		{
			get
			{
				// The selected company, when present, is inserted in parentheses before the
				// closing question mark.
				string message = "Do you want to save to Sage";
				string CompanyName = CompanyNameProvider.GetSelectedCompany();
				if (!string.IsNullOrWhiteSpace(CompanyName))
				{
					message = message + " (Company:" + CompanyName + ")";
				}

				message = message + "?";
				return message;
			}
		}

		protected virtual bool DisplaySaveConfirmation()
		{
			return DisplaySaveConfirmation(null, SaveHelpPage);
		}

		protected bool DisplaySaveConfirmation(string additionalMessage, string helpPage)
		{
			// The listener answers by setting Result on the same event object, so the value is
			// read after Publish returns.
			var confirmation = new DisplayConfirmationEvent(additionalMessage, SaveConfirmationMessage, helpPage);
			EventPublisher?.Publish(confirmation);

			return confirmation.Result;
		}

		/// <summary>
		/// On the UI, this displays a YesNo confirmation.
		/// In a CLI world, the answer is always yes.
		/// Don't forget! On the UI this only works if DisplayConfirmationUIListener
		/// is loaded into the Autofac container. This is not the default!
		/// </summary>
		/// <param name="header">Confirmation Screen Header</param>
		/// <returns>Yes or No from UI screen, always Yes for all other ex. CLI</returns>
		protected bool DisplayYesNoConfirmation(string header, string helpPage)
		{
			return DisplayYesNoConfirmation(header, helpPage, this.EventPublisher);
		}

		/// <summary>
		/// On the UI, this displays a YesNo confirmation.
		/// In a CLI world, the answer is always yes.
		/// Don't forget! On the UI this only works if DisplayConfirmationUIListener
		/// is loaded into the Autofac container. This is not the default!
		/// </summary>
		/// <param name="header">Confirmation Screen Header</param>
		/// <returns>Yes or No from UI screen, always Yes for all other ex. CLI</returns>
		protected static bool DisplayYesNoConfirmation(string header, string helpPage, IEventPublisher eventPublisher)
		{
			// The dialog offers Yes and No with No as the default option.
			var confirmation = new DisplayConfirmationEvent("", header, ConfirmationIcons.Question,
				ConfirmationOptions.Yes | ConfirmationOptions.No, ConfirmationOptions.No, helpPage);

			if (eventPublisher != null)
			{
				eventPublisher.Publish(confirmation);
			}

			return confirmation.Result;
		}

		protected virtual bool DisplayYesNoConfirmation(string header)
		{
			return DisplayYesNoConfirmation(header, "https://help.prilelia.example/articles/#!sage-v3-1000-excelerator-online-help-publication/introducing-excelerator");
		}

		protected void ResetBeforeSave()
		{
		}

		/// <summary>
		/// Saves the batch in chunks of splitSize children. Each chunk carries the original warning
		/// settings and the running AlreadyProcessed count. Example: with 5 children and splitSize
		/// 2 the chunks hold 2, 2 and 1, and AlreadyProcessed goes 0, 2, 4. The returned object
		/// collects the saved children of every chunk, plus the errors of any chunk that failed.
		/// </summary>
		protected TBase AttemptSaveWithSplit<TBase, THeader>(int splitSize, BusinessDTO inBatch)
			where TBase : MainBusinessDTO, new()
			where THeader : BusinessDTO
		{
			var mainBusinessDTO = new TBase();
			// The input must really be a TBase, or this cast throws.
			TBase origBatch = (TBase)inBatch;
			List<THeader> intialBusinessHeader = origBatch.Children.Cast<THeader>().ToList();
			// TrueChildTotal holds the full count so that each chunk can report progress against
			// the whole batch and not only against its own children.
			origBatch.TrueChildTotal = intialBusinessHeader.Count;
			foreach (List<THeader> subChildList in Split<THeader>(intialBusinessHeader, splitSize))
			{
				var subBatch = new TBase();
				// Copying the ignore lists lets warnings the user already accepted in an earlier
				// chunk pass silently in later ones.
				subBatch.IgnoreWarnings.AddRange(origBatch.IgnoreWarnings);
				subBatch.IgnoreAllWarnings = origBatch.IgnoreAllWarnings;
				subBatch.TrueChildTotal = intialBusinessHeader.Count;
				subBatch.AlreadyProcessed = origBatch.AlreadyProcessed;
				subChildList.ForEach(child => subBatch.Children.AddChild(child));

				// A null return here means the user cancelled at a warning; the loop then stops and
				// returns what has been saved so far.
				MainBusinessDTO savedBatch = AttemptSaveSubBatch(subBatch, (api, batch) => InvokeSave(api, batch));
				if (savedBatch == null)
				{
					break;
				}

				// Errors are gathered into the combined result. When the continue-on-error option
				// is off, saving stops after the first failing chunk, and that chunk's saved
				// children are not added.
				if (subBatch.HasErrorsOrCancelledWarnings)
				{
					mainBusinessDTO.ErrorList.AddRange(subBatch.ErrorList);

					if (!BaseExceleratorOptions.GetContinueSaveOnErrorOption(OptionsConfigurationService))
					{
						// This has to be here. We only want one set of errors. This one.
						break; // Stop everything, return what's got so far.
					}
				}
				// ToList takes a copy before the children are moved into the combined result.
				foreach (var child in savedBatch.Children.Cast<THeader>().ToList()) mainBusinessDTO.Children.AddChild(child);

				// The following is needed as each subBatch save has a new IgnoreWarnings list.
				// These then need to be transferred back into to the original list
				// so we can check against them next save. Ignore warnings are added into
				// the Excelerator DTO from the click made by the user.
				// If we wanted to keep this here, we'd want more error handling here.
				origBatch.IgnoreWarnings.Clear();
				origBatch.IgnoreWarnings.AddRange(subBatch.IgnoreWarnings);

				// The ignore-all flag and the timing also carry forward, so the next chunk starts
				// with what the user chose on this one.
				origBatch.IgnoreAllWarnings = subBatch.IgnoreAllWarnings;
				origBatch.TimeToProcess += subBatch.TimeToProcess;
				origBatch.AlreadyProcessed += subBatch.Children.Count;
				// Writes the status and failure reason of this chunk's rows to the sheet before
				// the next chunk is sent.
				PopulateStatus<THeader>(savedBatch);
			}

			return mainBusinessDTO;
		}

		/// <summary>
		/// Runs only when the sheet has an UpdateStatus range for TDTO. Each child's SourceId is
		/// converted to an integer row, so a SourceId that is not numeric makes the conversion
		/// throw.
		/// </summary>
		protected void PopulateStatus<TDTO>(MainBusinessDTO batch) where TDTO : BusinessDTO
		{
			var rangeGroupStatus = LoadRangeStatus();

			if (rangeGroupStatus.PropertyExists<TDTO>(x => x.UpdateStatus))
			{
				foreach (TDTO child in batch.Children)
				{	// child.SourceID is an object that is the index to the row. It could be an int or IPropertyToRow (PrileliaDataSet)
					// Fails when read in Excelerator if data does not exist for batch export (as this would be used for index).
					SpreadsheetIOAPI.PutValue<TDTO>(Conversions.ToInteger(child.SourceId), x => x.UpdateStatus, child.UpdateStatus.ToString());

					// An invalid child gets the description of the first error whose SourceId
					// matches its own. When no error matches, its old reason on the sheet is left
					// as it was.
					if (!child.IsValid)
					{
						var errorForChild = batch.ErrorList.Where(x => Operators.ConditionalCompareObjectEqual(x.SourceId, child.SourceId, false));
						if (errorForChild.Count() > 0)
						{
							SpreadsheetIOAPI.PutValue<TDTO>(Conversions.ToInteger(child.SourceId), x => x.ValidationFailureReason, errorForChild.ElementAtOrDefault(0).Description);
						}
					}
					else
					{
						// A valid child has its previous failure reason cleared.
						SpreadsheetIOAPI.PutValue<TDTO>(Conversions.ToInteger(child.SourceId), x => x.ValidationFailureReason, "");
					}
				}
			}
		}

		/// <summary>
		/// A splitBy of 0 returns the whole list as one chunk. An empty list with a non-zero
		/// splitBy returns no chunks at all.
		/// </summary>
		public List<List<T>> Split<T>(List<T> sourceList, int splitBy)
		{
			var splitted = new List<List<T>>();

			if (splitBy == 0)
			{
				splitted.Add(sourceList);
				return splitted;
			}

			for (int i = 0; i < sourceList.Count; i = i + splitBy)
			{
				// Don't go out of range with the last chunk.
				splitted.Add(sourceList.GetRange(i, Math.Min(splitBy, (sourceList.Count - i))));
			}
			return splitted;
		}

		virtual protected void SetOptionsOnDTO(MainBusinessDTO subBatch)
		{
			subBatch.ContinueSaveAfterError = BaseExceleratorOptions.GetContinueSaveOnErrorOption(OptionsConfigurationService);
		}

		/// <summary>
		/// Calls the save repeatedly until no unhandled warning remains. Returns null when the user
		/// cancels, either through BusinessWarningHandler or by declining a warning here; otherwise
		/// it returns the last result from the API.
		/// </summary>
		protected MainBusinessDTO AttemptSaveSubBatch(MainBusinessDTO subBatch, Func<IBusinessAPI, MainBusinessDTO, MainBusinessDTO> methodToInvoke)
		{
			MainBusinessDTO returnDTO = null;
			bool actionRequired = false;

			// Options are applied once before the loop, so every retry sends the same
			// continue-on-error setting.
			SetOptionsOnDTO(subBatch);

			do
			{
				// The flag is cleared before each call so that a cancel from an earlier round
				// cannot end this one.
				CancelProcessing = false;
				ShowProgress("Saving data");

				returnDTO = methodToInvoke(_businessAPI, subBatch);

				HideProgress();

				actionRequired = false;

				if (CancelProcessing)
				{   // There was a strange situation where messages continue to appear after user clicked cancel which
					// occurred when a second set of messages appeared after cancellation, and became active when the
					// user happened to click on the spreadsheet after the message box disappeared. No amount of synchronisation
					// would prevent the issue. Setting CancelProcessing = false prior to calling business API fixed it for validation,
					// but did not when saving. Hence, checking the flag on return seems a logical solution.
					return null;
				}

				// Only the first unhandled warning is shown per round. Once answered, it is added
				// to an ignore list and the batch is sent again, so N warnings need up to N+1
				// calls.
				if (returnDTO.HasWarningsNotIgnoredOrHandled)
				{
					var warning = (WarningMessageDTO)returnDTO.ErrorList.FirstOrDefault(x => x is WarningMessageDTO && !x.HasBeenHandled);
					if (warning != null)
					{
						var evnt = new WarningEventArgs(warning);
						EventPublisher.Publish(new BusinessWarningUIEvent(evnt));

						if (!evnt.ContinueSelected)
						{
							return null;
						}

						// Ignore-all marks the whole batch. Apply-to-all-of-this-type adds the
						// warning to the batch list. Otherwise the warning is attached to the
						// child found by SourceId2, and to the batch when no such child exists.
						if (evnt.IgnoreAllWarnings)
						{
							subBatch.IgnoreAllWarnings = true;
						}
						else
						{
							if (evnt.ApplyToAllThisType)  // This might now be possible again (if doing lines).
							{
								subBatch.IgnoreWarnings.Add(evnt.WarningData);
							}
							else
							{
								var dtoToIgnore = subBatch.FindSourceID2Recursive(warning.SourceId2);
								if (dtoToIgnore != null)
								{
									dtoToIgnore.IgnoreWarnings.Add(evnt.WarningData);
								}
								else
								{
									subBatch.IgnoreWarnings.Add(evnt.WarningData);
								}
							}
						}
						actionRequired = true;

						var _ = warning.SelectedOption;
					}
				}
			} while (actionRequired);

			return returnDTO;
		}

		private MainBusinessDTO InvokeSave(IBusinessAPI api, MainBusinessDTO DTO)
		{
			return api.Save(DTO);
		}

		// Used when saving with no split, so total batch is saved en masse, can be overloaded if a complex save is needed
		virtual protected MainBusinessDTO AttemptSave(MainBusinessDTO loadedData)
		{
			return AttemptSaveSubBatch(loadedData, (api, batch) => InvokeSave(api, batch));
		}

		virtual protected bool CheckIfAnySaved(MainBusinessDTO data)
		{
			return data.Children.Cast<BusinessDTO>().Any(child => child.IsSaved);
		}

		/// <summary>
		/// Clears the old validation results, leaves validation mode so warnings reach the handler,
		/// then lets the services object confirm and run the save. The callback decides between a
		/// success message, a nothing-saved or no-data message, and error handling.
		/// </summary>
		protected IMainBusinessObject InternalSaveBatch(Func<MainBusinessDTO, MainBusinessDTO> attemptSave, Func<Type, object, bool> excludeSaved)
		{
			var clearEvent = new ValidationResultsClearEvent();
			EventPublisher.Publish(clearEvent);

			IsValidationMode = false;

			var result = ExceleratorServicesBase.Save(attemptSave, excludeSaved,
				() => DisplaySaveConfirmation(),
				null,
				(data) =>
				{
					var totalItemsSaved = CheckIfAnySaved(data);

					// Success needs both no errors or cancelled warnings and at least one saved
					// child. The sheet is updated before the result message, and the file save and
					// UpdateAfterSave come after it.
					if (!data.HasErrorsOrCancelledWarnings)
					{
						if (totalItemsSaved)
						{
							UpdateSheetAfterSave(data);
							DisplaySaveResult(data);
							SaveFileAfterPost(data);
							UpdateAfterSave?.Invoke(data);
						}
						else
						{
							// With nothing saved, a batch that had children reports nothing saved,
							// and an empty batch reports no data found.
							if (WasDataFound(data))
							{
								DisplayNothingSavedResult(data);
							}
							else
							{
								var noData = new InformationEvent("No data found.", SaveHelpPage);
								EventPublisher.Publish(noData);
							}
						}
					}
					else
					{
						// Real errors go through HandleErrorAfterSave; otherwise only cancelled
						// warnings remain, and they are listed as validation results.
						if (data.HasErrors)
						{
							HandleErrorAfterSave(data);
						}
						else
						{
							HandleValidationErrors(data.ErrorList);
						}
					}

					return;
				});

			// Item1 holds range errors from the services call and Item3 the saved result that is
			// returned; the range errors are shown only in interactive mode.
			if (!NonInteractiveMode && result.Item1 != null && result.Item1.Count > 0)
			{
				DisplayRangeValidationErrors(result.Item1);
			}

			try
			{
				SpreadsheetIOAPI.ProcessingRow += ShowProgress;

				if (result.Item3 != null)
				{
					if (result.Item3.Children != null)
					{
						Logger.Info($"{this.ProgramName} has taken time to save {result.Item3.Children.Count} records : {result.Item3.TimeToProcess}");
					}
					else
					{
						Logger.Info($"{this.ProgramName} has taken time to save : {result.Item3.TimeToProcess}");
					}

				}
			}
			finally
			{
				// Unsubscribing in finally ensures ShowProgress is not left attached to
				// ProcessingRow, and progress is hidden even if logging throws.
				SpreadsheetIOAPI.ProcessingRow -= ShowProgress;
				HideProgress();
			}

			return result.Item3;
		}

		virtual protected bool WasDataFound(MainBusinessDTO mainBusinessDTO)
		{
			return mainBusinessDTO.Children.Count > 0;
		}

		public virtual IMainBusinessObject SaveBatch()
		{
			return InternalSaveBatch(data => AttemptSave(data), null);
		}

		/// <summary>
		/// Reads only the first entry of ErrorList, so the list must not be empty. That error is
		/// selected on the sheet unless it is a warning the user chose to ignore.
		/// </summary>
		virtual protected void HandleErrorAfterSave(IMainBusinessObject dto)
		{
			var err = dto.ErrorList[0];
			var warn = err as WarningMessageDTO;
			if (warn == null || !warn.WasIgnored)  // Warnings that have been handled don't need to select on spreadsheet
			{
				SelectError(err);
			}

			if (!err.HasBeenHandled)
			{
				// A transaction size above 0 publishes the whole batch as a mixed-error event;
				// otherwise only the single error is published.
				bool useWorkaround = BaseExceleratorOptions.GetTransactionSizeOptionKeyOption(OptionsConfigurationService) > 0;
				if (useWorkaround)
				{
					EventPublisher.Publish(new BusinessMixedErrorEvent((MainBusinessDTO)dto));
				}
				else
				{
					// Should finish processing when this is set
					EventPublisher.Publish(
					new BusinessErrorDTOEvent(err));
				}
			}
		}

		virtual protected bool DataFoundOnSheet(IMainBusinessObject sheetDTO)
		{
			return sheetDTO != null;
		}

		virtual protected string GetReference(IMainBusinessObject dto)
		{
			return string.Empty;
		}

		/// <summary>
		/// Returns true only when the subclass allows it, the file-save option is on, the run is
		/// interactive and the provider reports success.
		/// </summary>
		virtual protected bool SaveFileAfterPost(IMainBusinessObject dto)
		{
			if (FileSaveProvider == null || !AllowToSaveFileAfterPost)
			{
				return false;
			}

			var saveOption = OptionsConfigurationService.GetFileSaveOptions();
			if (!saveOption.IsSaveToFile)
			{
				return false;
			}

			if (NonInteractiveMode)
			{
				return false;
			}

			string reference = GetReference(dto);
			return FileSaveProvider.SaveToFile(saveOption, reference);
		}

		virtual protected void DisplaySaveResult(IMainBusinessObject result)
		{
			EventPublisher.Publish(new InformationEvent(SavedMessage(result), SavedMessage2(result), SaveHelpPage));
		}

		virtual protected void DisplayNothingSavedResult(IMainBusinessObject result)
		{
			EventPublisher.Publish(new InformationEvent("No data saved.", SaveHelpPage));
		}

		virtual protected string SavedMessage2(IMainBusinessObject result)
		{
			return SavedMessage(result);
		}

		virtual protected void ProgressMessageBeforeValidation(IMainBusinessObject loadedData)
		{
			ShowProgress("Validating");
		}

		/// <summary>
		/// Range errors stop validation before the business API is called and are returned as a new
		/// list.
		/// </summary>
		public virtual List<ErrorMessageDTO> ValidateBatch()
		{
			var clearEvent = new ValidationResultsClearEvent();
			EventPublisher.Publish(clearEvent);

			IList<ErrorMessageDTO> errors = ValidateRanges();
			if (errors.Any())
				return errors.ToList();

			return InternalValidateBatch(null, null);
		}

		protected bool ExcludeValidated<THeader>(Type t, Object obj) where THeader : BusinessDTO
		{
			return ExcludeDTO<THeader>(t, obj, UpdateStatusEnum.Valid); //NO_TRANSLATE
		}

		protected bool ExcludeSaved<THeader>(Type t, Object obj) where THeader : BusinessDTO
		{
			return ExcludeDTO<THeader>(t, obj, UpdateStatusEnum.Saved); //NO_TRANSLATE
		}

		/// <summary>
		/// Matches only when the runtime type is exactly THeader, so a derived type is never
		/// excluded. Example: a THeader child with status Saved is excluded by ExcludeSaved, but
		/// not by ExcludeValidated.
		/// </summary>
		protected bool ExcludeDTO<THeader>(Type t, Object obj, UpdateStatusEnum statusToExclude) where THeader : BusinessDTO
		{
			return t == typeof(THeader) && (((THeader)obj).UpdateStatus == statusToExclude);
		}

		/// <summary>
		/// Sets validation mode so BusinessWarningHandler ignores warnings, and brackets the work
		/// in bulk-processing events. The results are shown through events and sheet updates rather
		/// than through the return value.
		/// </summary>
		virtual protected List<ErrorMessageDTO> InternalValidateBatch(Action<MainBusinessDTO> populateStatus, Func<Type, Object, bool> excludeValidated)
		{
			IsValidationMode = true;
			EventPublisher?.Publish(new BulkSpreadsheetProcessingEvent(true));

			var result = ExceleratorServicesBase.Validate(populateStatus, excludeValidated, data =>
			{
				ProgressMessageBeforeValidation(data);
			}, null, ValidationHelpPage);

			EventPublisher?.Publish(new BulkSpreadsheetProcessingEvent(false));

			if (!NonInteractiveMode && result.Item1 != null && result.Item1.Count > 0)
			{
				DisplayRangeValidationErrors(result.Item1);
			}

			// Item2 is the data read from the sheet and is passed on even when Item3, the
			// validation result, is null.
			UpdateSheetAfterValidation(result.Item2);

			if (result.Item3 != null)
			{
				DisplayValidationResult(result.Item3);
			}

			return null;
		}

		virtual protected void DisplayValidationResult(MainBusinessDTO validateResult)
		{
			// Shows the count of items read, then either the error list, whose entries select
			// their cells when clicked, or a success message.
			ShowProgress($"Items read:{validateResult.Children.Count}");

			if (validateResult.ErrorList.Count > 0)
			{
				HandleValidationErrors(validateResult.ErrorList);
			}
			else
			{
				DisplaySuccessfulValidation(validateResult);
			}
		}

		virtual protected void DisplaySuccessfulValidation(IMainBusinessObject validateResult)
		{
			EventPublisher?.Publish(new InformationEvent("No error found", ValidationHelpPage));
		}

		virtual protected string HelpFileName
		{
			get
			{
				return "https://help.prilelia.example";
			}
		}

		public void ShowHelp()
		{
			Utilities.ShowHelp(null, HelpFileName, string.Empty);
		}

		// Really should be in a lower level class like ExceleratorBaseConstants
		virtual protected string OptionsHelpPage
		{
			get { return "https://help.prilelia.example"; }
		}

		virtual protected string ClearAllHelpPage
		{
			get { return "https://help.prilelia.example"; }
		}

		virtual protected string SaveHelpPage
		{
			get { return "https://help.prilelia.example/articles/#!sage-v3-1000-excelerator-online-help-publication/save-to-sage"; }
		}

		virtual protected string ValidationHelpPage
		{
			get { return "https://help.prilelia.example/articles/#!sage-v3-1000-excelerator-online-help-publication/save-to-sage"; }
		}

		virtual protected void HandleValidationErrors(List<ErrorMessageDTO> errList)
		{
			// The alert gets a callback that selects the clicked error on the sheet and another
			// that hides progress.
			EventPublisher.Publish(
				new ValidationResultsAlertEvent(errList,
					(ErrorMessageDTO err) => SelectError(err),
					() => HideProgress()));
		}

		virtual protected string DemoMessage
		{
			get
			{
				return "Demo licences are limited to a maximum of 5 lines. Please obtain a full licence to remove restrictions." + Environment.NewLine +
					"Thank you for using Excelerator Technology." + Environment.NewLine + "Prilelia Limited : +44 (0)20 0000 0000";
			}
		}

		/// <summary>
		/// Hooked to the licensing API in the constructor; hides progress first so the alert is not
		/// covered by the progress display.
		/// </summary>
		private void DemoLicenceExceeded()
		{
			if (!_demoWarningGiven)
			{
				HideProgress();
				EventPublisher.Publish(new AlertEvent(DemoMessage));
				_demoWarningGiven = true;
			}
		}

		/// <summary>
		/// Deal with a value being entered in the spreadsheet
		/// </summary>
		/// <param name="enteredValue">String value entered</param>
		public virtual void OnFastEntry(string enteredValue)
		{
			// A blank value never starts a browse.
			if (string.IsNullOrWhiteSpace(enteredValue))
			{
				return;
			}

			try
			{
				IsFastEntry = true;

				var rngStatus = LoadRangeStatus();
				// A browse is attempted only when the sheet has at least one status range. Any
				// exception is published as an application error rather than thrown back to the
				// spreadsheet event.
				if (rngStatus.StatusList.Count > 0)
				{
					BrowseRanges(enteredValue);
				}
			}
			catch (Exception ex)
			{
				HandleAppException(ex);
			}
			finally
			{
				IsFastEntry = false;
			}
		}

		public string BrowseComponentName { get; set; }

		/// <summary>
		/// The sheet reader and writer under SpreadsheetIOAPI, whose events tell when the module
		/// puts values on the sheet or clears ranges.
		/// </summary>
		public Prilelia.Excelerator.Types.Interfaces.ISpreadsheetIO SpreadsheetIO => (SpreadsheetIOAPI as Prilelia.Excelerator.Core.SpreadsheetIOAPI)?.SpreadsheetIO;

		/// <summary>
		/// The company entered on the sheet, for the providers that ask which company to use.
		/// </summary>
		public virtual void GetEnteredCompany(ref string company)
		{
			// The spreadsheet may replace the value passed in by reference.
			SpreadsheetAPI.GetEnteredCompany(ref company);
		}

		public bool BrowseRanges()
		{
			// An empty active cell is browsed with an empty string.
			object value = SpreadsheetIOAPI.GetActiveRangeValue() ?? string.Empty;
			return BrowseRanges(value.ToString());
		}

		public virtual bool BrowseRanges(string enteredValue)
		{
			return BrowseRanges(enteredValue, true);
		}

		protected void LoadCompany()
		{
			EventPublisher?.Publish(new PreloadCompanyEvent());
		}

		/// <summary>
		/// Returns false when range errors exist, when the active range has no browse function, or
		/// when none could be created. BrowseAvailableForThisRange must run before
		/// CreateBrowseObject because it refreshes CurrentExcelMeta and the offsets through
		/// RightClickMenuItems.
		/// </summary>
		public bool BrowseRanges(string enteredValue, bool filterIfOneFound)
		{
			var results = ValidateRanges();
			if (results.Count > 0)
				return false;

			if (!BrowseAvailableForThisRange())
				return false;

			try
			{
				SwitchOnOffFastEntry(true);

				var browse = CreateBrowseObject(enteredValue, filterIfOneFound);
				if (browse != null)
				{
					// The company is preloaded for every range except the one named Company
					// itself.
					if (browse.CurrentRange.Name != "Company")
					{
						LoadCompany();
					}
					browse.DisplayBrowse();
					SwitchOnOffFastEntry(false);
					return true;
				}
			}
			finally
			{
				// The finally block sends false again, so the handler is reset even when building
				// or showing the browse throws.
				SwitchOnOffFastEntry(false);
			}
			return false;
		}

		protected virtual IBrowse CreateBrowseObject(string enteredValue, bool filterIfOneFound)
		{
			IBrowse browse = null;

			// Uses the range stored by the last RightClickMenuItems call; without that call
			// CurrentExcelMeta is unset.
			var browseFunc = AddExcelBrowseMetaData.GetBrowseFunc(CurrentExcelMeta.Key());
			if (browseFunc == null)
			{
				return null;
			}

			browse = browseFunc();
			if (browse != null)
			{
				browse.Index = OffsetInBrowseRange;
				browse.CurrentRange = CurrentExcelMeta;
				browse.EnteredValue = enteredValue;
				// The flag is copied as it stands into the property of that name.
				browse.DontFilterIfOneFound = filterIfOneFound;
				browse.IsFastEntry = SpreadsheetAPI.CheckFastEntry && IsFastEntry;
				browse.OffsetInBrowseRange = OffsetInBrowseRange;
				// Multi-selection is allowed only when the range spans more than one cell, for
				// example 1 gives single selection and 10 gives multi-selection.
				browse.UseMultiSelection = (LoadRangeStatus().StatusList[CurrentExcelMeta.PropertyName.FullName()].RangeSize > 1);
			}

			return browse;
		}

		protected string BrowseCaption
		{
			get { return "Brow&se Records"; }  // Must be different from BrowseButton in Ribbon.xml as is an XML element attribute
		}

		public List<RightClickContextMenuItem> RightClickMenuItems()
		{
			var rtClickMenuItems = new List<RightClickContextMenuItem>();

			var meta = SpreadsheetIOAPI.InAnyRangeWithStatus();
			// No menu is offered when the selection is outside any status range or has no offsets;
			// in that case the stored range and offsets keep their earlier values.
			if (meta.Item1 == null || meta.Item3.Count == 0)
			{
				return rtClickMenuItems;
			}

			CurrentExcelMeta = meta.Item1;
			if (meta.Item3.Count == 1)
			{
				OffsetInBrowseRange = meta.Item3[0].Item1;
			}
			OffsetsAndRowsSelected = meta.Item3;

			if (AddExcelBrowseMetaData.GetBrowseFunc(CurrentExcelMeta.Key()) != null)
			{
				rtClickMenuItems.Add(RightClickContextMenuItem.CreateBrowseRtClickItem());
			}

			// Subclasses may add items after the browse entry, using the offsets, the range
			// metadata and the range status found here.
			AddCustomRightClickOptions(ref rtClickMenuItems, meta.Item3, meta.Item1, meta.Item2);

			return rtClickMenuItems;
		}

		virtual protected void AddCustomRightClickOptions(ref List<RightClickContextMenuItem> menuItems, List<(int, int)> offsets, ExcelMetaDataField exMetaData, RangeStatus rngStatus)
		{ }

		public virtual bool BrowseAvailableForThisRange()
		{
			// A null tag is compared as an empty string on both sides. Building the menu here also
			// updates the stored range and offsets.
			return RightClickMenuItems().Any(x => (x.Tag ?? "") == (RightClickContextMenuItem.CreateBrowseRtClickItem().Tag ?? ""));
		}

		protected void SwitchOnOffFastEntry(bool switchOff)
		{
			if (SwitchFastEntryHandler != null)
			{
				SwitchFastEntryHandler.Invoke(switchOff);
			}
		}

		protected virtual void CheckForDiscontinued()
		{
			// The status is read twice, but the cache is reset only when empty, so both calls
			// normally return the same cached data.
			if (LoadRangeStatus().DiscontinuedPropertiesFound.Count > 0)
			{
				EventPublisher.Publish(new DiscontinuedRangesFoundEvent(LoadRangeStatus(), this.SpreadsheetAPI));
			}
		}

		public void RaiseStartDownloadingEvent(ref DownloadArgument downloadArg)
		{
			EventPublisher.Publish(new BeforeFetchEvent(downloadArg));
		}

		public void RaiseAfterFetchedEvent(ref DownloadArgument downloadArg)
		{
			EventPublisher.Publish(new AfterFetchEvent(downloadArg));
		}

		public void HandleDownloadEvent(IBrowseEvent browseEvent)
		{
			// A request to retrieve selected data becomes a before-fetch event, and a populate
			// step becomes an after-fetch event; any other browse event is ignored.
			if (browseEvent is BeforeSelectedDataRetrievedEvent beforeSelectedDataRetrievedEvent)
			{
				var downloadArg = beforeSelectedDataRetrievedEvent.DownloadArgument;
				EventPublisher.Publish(new BeforeFetchEvent(downloadArg));
			}
			else if (browseEvent is BeforePopulateEvent beforePopulateEvent)
			{
				var downloadArg = beforePopulateEvent.DownloadArgument;
				EventPublisher.Publish(new AfterFetchEvent(downloadArg));
			}
		}

		void IHandleEvent<IBrowseEvent>.Handle(IBrowseEvent browseEvent)
		{
			HandleDownloadEvent(browseEvent);
		}

		protected ModuleTypeEnum GetModuleFromProgramName(string programName)
		{
			// Matching ignores case because of ToUpperInvariant; a name not listed throws, and a
			// null name throws when ToUpperInvariant is called on it.
			switch (programName.ToUpperInvariant())
			{
				case "SAGE200CBRECEIPTSEXCELERATOR": return ModuleTypeEnum.CBReceipts;
				case "SAGE200CUSTOMERDELIVERYADDRESSEXCELERATOR": return ModuleTypeEnum.CustomerDeliveryAddress;
				case "SAGE200CUSTOMERSEXCELERATOR": return ModuleTypeEnum.Customers;
				case "SAGE200NLJOURNALSEXCELERATOR": return ModuleTypeEnum.NLJournal;
				case "SAGE200NOMINALRECONCILIATION": return ModuleTypeEnum.NominalReconciliation;
				case "SAGE200PLINVOICEEXCELERATOR": return ModuleTypeEnum.PLInvoice;
				case "SAGE200PRICEBANDSEXCELERATOR": return ModuleTypeEnum.PriceBands;
				case "SAGE200PURCHASELEDGERALLOCATIONEXCELERATOR": return ModuleTypeEnum.PurchaseLedgerAllocation;
				case "SAGE200PURCHASEORDEREXCELERATOR": return ModuleTypeEnum.PurchaseOrders;
				case "SAGE200PURCHASERETURNSEXCELERATOR": return ModuleTypeEnum.PurchaseReturns;
				case "SAGE200SALESINVOICEEXCELERATOR": return ModuleTypeEnum.SLInvoice;
				case "SAGE200SALESLEDGERALLOCATIONEXCELERATOR": return ModuleTypeEnum.SalesLedgerAllocation;
				case "SAGE200SALESORDEREXCELERATOR": return ModuleTypeEnum.SalesOrder;
				case "SAGE200SALESQUOTATIONEXCELERATOR": return ModuleTypeEnum.SalesQuotation;
				case "SAGE200SALESRETURNSEXCELERATOR": return ModuleTypeEnum.SalesReturns;

				case "SAGE200INVOICINGEXCELERATOR": return ModuleTypeEnum.Invoicing;

				case "SAGE200STOCKTRANSFERSEXCELERATOR": return ModuleTypeEnum.StockTransfers;
				case "SAGE200STOCKEXCELERATOR": return ModuleTypeEnum.Stocks;
				case "SAGE200SUPPLIERPRICELISTEXCELERATOR": return ModuleTypeEnum.SupplierPriceList;
				case "SAGE200SUPPLIEREXCELERATOR": return ModuleTypeEnum.Suppliers;
				case "SAGE200TAXSETTLEMENTCREDITNOTE": return ModuleTypeEnum.TaxSettlementCreditNote;
				default: throw new Exception($"Couldn't get Module from program name {programName}");
			}
		}

		/// <summary>
		/// ClearAll starts at row 1. AppendFromCurrent lets InAnyRange overwrite the -1 through the
		/// reference. Append starts one row past the key range extent, for example an extent of 10
		/// gives 11. Any other option returns -1.
		/// </summary>
		public static int GetStartingPoint(DownloadClearOptionEnum clearOption, ISpreadsheetIOAPI spreadsheetIOAPI)
		{
			int startingPoint = -1;
			switch (clearOption)
			{
				case DownloadClearOptionEnum.ClearAll:
					startingPoint = 1;
					break;

				case DownloadClearOptionEnum.AppendFromCurrent:
					spreadsheetIOAPI.InAnyRange(ref startingPoint);
					break;

				case DownloadClearOptionEnum.Append:
					int extents = spreadsheetIOAPI.GetRangeExtent(spreadsheetIOAPI.GetKeyRange().RangeName);
					startingPoint = extents + 1; // Don't remove headers
					break;

				default:
					break;  // Don't want to actually do a clear
			}

			return startingPoint;
		}

		public delegate void TotalsDisplayDelegate(object sender, ProgressEndArgs e);

		public delegate void UpdateAfterSaveEventHandler(object dto);
	}
}
