/*
 * Generic base for spreadsheet tools that work on master records through a master API. Download,
 * single-row delete, populate and print each start with ValidateRanges, which also runs the
 * discontinued check when base validation passes. Populate reads codes from the sheet's key range
 * and fetches records with GetDownloadDataForCodes, either in one batch or row by row. Matches go
 * back onto the sheet through the services' PutItemOnSheet, and invalid codes are listed in a
 * dialog. Delete and save outcomes are written into the UpdateStatus column, and confirmations
 * come back on published events.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Linq.Expressions;
using System.Text;
using Autofac;
using Microsoft.VisualBasic.CompilerServices;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Sage200.Services.Master;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Types.Interfaces;
using Prilelia.Wpf;

namespace Prilelia.Excelerator.Sage200.Finance
{
    public abstract class MasterExceleratorBase<TBaseDTO, TDTO, TBrowseDTO, TIApi> : MasterExceleratorBase<TDTO>
        where TBaseDTO : MasterBaseDTO
        where TDTO : MasterDTO
        where TIApi : class, IMasterAPI<TDTO>
    {
        /// <summary>
        /// Set by casting serviceAggregate.BusinessAPI with "as", so it is null when that API does
        /// not implement TIApi; DeleteRecords goes through BusinessAPI instead.
        /// </summary>
        protected TIApi Proxy;

        protected bool IsFromDownload;

        /// <summary>
        /// Shown by Download; its IsDownload flag is true only while DisplayBrowse runs.
        /// </summary>
        private IMasterDownloadBrowse _masterDownloadBrowse;

        protected abstract List<TDTO> GetDownloadData(List<Dictionary<string, object>> codeList);

        /// <summary>
        /// Used by PopulateFromSheet with GetTheseCodes filled; callers treat a null or empty list
        /// as no match.
        /// </summary>
        protected abstract List<TDTO> GetDownloadDataForCodes(MasterDataServiceArgs masterDataServiceArgs);

        public MasterExceleratorBase(IS200MasterExceleratorServiceAggregate serviceAggregate)
            : base(serviceAggregate)
        {
            Proxy = serviceAggregate.BusinessAPI as TIApi;
            _masterDownloadBrowse = serviceAggregate.MasterDownloadBrowse;
        }

        /// <summary>
        /// Calls Delete once for all codes, then publishes a Reference/Result table headed by
        /// NoOfItemsDeleted, one row per returned item.
        /// </summary>
        protected void DeleteRecords(List<string> codes)
        {
            var result = ((IMasterAPI<TDTO>)BusinessAPI).Delete(codes);
            HideProgress();
            var browseInfo = new ResultsEvent(new List<string> { "Reference", "Result" }, DeletionHelpPage);
            browseInfo.Header = result.NoOfItemsDeleted + " account(s) deleted." + Environment.NewLine +
                                "Click on details to see the lines deleted";
            foreach (var res in result)
                browseInfo.ResultsList.Add(new List<string> { res.Reference, res.Name });

            EventPublisher.Publish(browseInfo);
            // Status goes to sheet rows by result order, not by the row the code came from.
            PopulateDeleteErrorsOnSheet(result);
        }

        /// <summary>
        /// Any validation error stops before the company is loaded or the browse is shown.
        /// </summary>
        public override void Download()
        {
            var errList = ValidateRanges();
            if (errList.Any())
                return;

            LoadCompany();
            _masterDownloadBrowse.IsDownload = true;
            _masterDownloadBrowse.DisplayBrowse();
            _masterDownloadBrowse.IsDownload = false;
        }


        public void DeleteFromRightClick(string value)
        {
            var errList = ValidateRanges();
            if (errList.Any())
                return;

            var displayConfirm = new DisplayConfirmationEvent("",
                    "Are you sure want to delete the selected record?", DeletionHelpPage);

            EventPublisher.Publish(displayConfirm);
            // Result is read straight after Publish, so a handler must set it while Publish runs;
            // otherwise nothing is deleted.
            if (displayConfirm.Result)
            {
                ShowProgress("Deleting records...");
                DeleteRecords(new List<string>(new[] { value }));
                HideProgress();
            }
        }

        /// <summary>
        /// Deletes every child line of the sheet's base DTO by Code. An empty sheet raises a
        /// business error before any confirmation is asked. After the deletion the file is saved,
        /// because AllowToSaveFileAfterPost is true here.
        /// </summary>
        protected void Delete(TBaseDTO baseDto)
        {
            var linesToDelete = baseDto.Children.Cast<TDTO>();

            if (baseDto.Children.Count == 0)
            {
                EventPublisher.Publish(new BusinessErrorEvent("There are no records on sheet to delete.",
                    DeletionHelpPage));
                return;
            }

            var displayConfirm = new MasterDeletionEvent(DeletionHelpPage);
            EventPublisher.Publish(displayConfirm);
            if (displayConfirm.Result)
            {
                ShowProgress("Deleting records...");
                DeleteRecords(linesToDelete.Select(dto => dto.Code).ToList());
                HideProgress();
                SaveFileAfterPost(baseDto);
            }
        }

        /// <summary>
        /// Writes each result's Name to UpdateStatus in rows 1, 2, 3… in result order; with three
        /// results, rows 1 to 3 are filled and later rows are left as they are.
        /// </summary>
        protected virtual void PopulateDeleteErrorsOnSheet(ResultList result)
        {
            var line = 1;

            foreach (var res in result)
            {
                SpreadsheetIOAPI.PutValue<TDTO>(line, dto => dto.UpdateStatus, res.Name);
                line++;
            }
        }

        protected override bool AllowToSaveFileAfterPost => true;


        /// <summary>
        /// The discontinued check runs only when the base returned no errors, and the list returned
        /// is always the base's list.
        /// </summary>
        public override IList<ErrorMessageDTO> ValidateRanges()
        {
            var errorMessages = base.ValidateRanges();

            if (!errorMessages.Any())
                CheckForDiscontinued();

            return errorMessages;
        }
        /// <summary>
        /// Publishes PopulateEvent first, then runs the batched populate only if the user answers
        /// yes to overwriting.
        /// </summary>
        public virtual void PopulateFromSheetWithConfirmation()
        {
         

            EventPublisher.Publish(new PopulateEvent(PopulateHelpPage));
            if (DisplayYesNoConfirmation("Do you want to overwrite all data already on the sheet?",PopulateHelpPage))
            {
                PopulateFromSheet();
            }
        }

        public virtual void PopulateFromSheet()
        {
            PopulateFromSheet(true);
        }

     


        /// <summary>
        /// Reads every key-range cell in rows 1..max. With batchIt the distinct codes go to a
        /// single lookup; otherwise each row is looked up as it is read, so a bad code does not
        /// shift the rows after it.
        /// </summary>
        protected virtual void PopulateFromSheet(bool batchIt)
        {
            var errList = ValidateRanges();
            if (errList.Any())
                return;

            int max;
            var range = SpreadsheetIOAPI.GetKeyRange();
            // A key range that is missing from the status cache throws, rather than being returned
            // as a validation error.
            if (RangeGroupStatusCache.GetData().PropertyExists(range.PropertyName))
            {
                max = SpreadsheetIOAPI.GetRowCount(range.PropertyName);
            }
            else
            {
                throw new Exception($"Key range {range.PropertyName} is missing from the sheet");
            }

            var codesByRow = new Dictionary<int, string>();
            var invalidCodes = new List<LineAndCode>();

            for (var i = 1; i <= max; i++)
            {
                var val = SpreadsheetIOAPI.GetValue(i, range);
                // Null and whitespace-only cells are skipped and never reported as invalid.
                if (val != null && !string.IsNullOrWhiteSpace(val.ToString()))
                {
                    var code = val.ToString();
                    // PutItemOnSheet takes i by ref, so it can move the loop counter on this path.
                    if (!batchIt)
                    {
                        // it's quicker to batch up all the codes and do one database lookup, but if the user enters invalid code
                        // then it blanks out the details of the account after the invalid code, so we go to the database with each loop on this path.

                        var masterDetailsLink = GetDownloadDataForCodes(new MasterDataServiceArgs {GetTheseCodes = new List<object> {code}});
                        if (masterDetailsLink != null && masterDetailsLink.Count > 0)
                        {
                            ((MasterExceleratorServices<TDTO>)ExceleratorServicesBase).PutItemOnSheet(masterDetailsLink[0], ref i);
                        }
                        else
                        {
                            invalidCodes.Add(new LineAndCode(i, code));
                        }
                    }

                    // Keeps only the first row for each code, compared case-sensitively: if rows 2
                    // and 5 both hold "A100", only row 2 is kept, but "a100" would get its own
                    // entry.
                    if (!codesByRow.ContainsValue(code))
                        codesByRow.Add(i, code);
                }
            }

            // One lookup for all distinct codes; when it returns null or empty, no row is filled
            // and none is reported invalid.
            if (batchIt)
            {
                var data =
                    GetDownloadDataForCodes(new MasterDataServiceArgs
                    {
                        GetTheseCodes = codesByRow.Select(f => (object) f.Value).ToList()
                    });
                if (data != null && data.Count > 0)
                {
                    foreach (var keyValuePair in codesByRow)
                    {
                        // Matching ignores case, so "a100" on the sheet finds a record coded
                        // "A100".
                        var singleMasterData = data.FirstOrDefault(x => x.Code.ToUpper() == keyValuePair.Value.ToUpper());
                        // The row is copied into a local because PutItemOnSheet needs a ref
                        // argument; changes it makes do not affect the dictionary loop.
                        var i = keyValuePair.Key;
                        if (singleMasterData == null)
                        {
                            invalidCodes.Add(new LineAndCode(keyValuePair.Key, keyValuePair.Value));
                        }
                        else
                        {
                            //Need to do this to make sure that Account populate to correct rows with any previous data in them
                            SpreadsheetIOAPI.ClearAllRanges(false, false, false, i);
                            ((MasterExceleratorServices<TDTO>)ExceleratorServicesBase).PutItemOnSheet(singleMasterData, ref i);
                        }
                    }
                }
            }


            // The invalid-code list is shown only when running interactively, one Line/Code pair
            // per entry.
            if (invalidCodes.Count > 0&&!NonInteractiveMode)
            {

                var mbox = new ResultsListDialog();
                var browseInfo = new Wpf.ViewModels.ResultsListViewModel();
                browseInfo.Header =
                    "A number of codes entered appear to be invalid so they have not been populated." +
                    Environment.NewLine + "Click on details to see the codes";
                browseInfo.ResultsList = new System.Collections.ObjectModel.ObservableCollection<object>();
                foreach (var res in invalidCodes)
                    browseInfo.ResultsList.Add(new List<string> { res.Line.ToString(), res.Code });
                browseInfo.ColumnHeadings = new List<string>(new[] { "Line", "Code" });
                mbox.ShowDialog(browseInfo);
            }


            // Closes any progress display opened by the caller; this method never opens one
            // itself.
            HideProgress();
        }

        private string ConvertListToSeparated(List<LineAndCode> source, string delim = ",")
        {
            var stringBuilder = new StringBuilder();
            foreach (var matchcode in source)
            {
                stringBuilder.Append(@Environment.NewLine + "Line:"+matchcode.Line+":" + matchcode.Code);
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Pairs a sheet row with the code read from it, for the invalid-code report.
        /// </summary>
        private class LineAndCode
        {
            public int Line { get; set; }
            public string Code { get; set; }

            public LineAndCode(int ln, string cd)
            {
                Line = ln;
                Code = cd;
            }
        }

        /// <summary>
        /// Writes the errors onto their rows after the base handling has run.
        /// </summary>
        protected override void HandleValidationErrors(List<ErrorMessageDTO> errList)
        {
            base.HandleValidationErrors(errList);
            PopulateSaveStatusOnSheet(errList);
        }

        /// <summary>
        /// Writes only the batch's error list onto the sheet; the base implementation is not
        /// called.
        /// </summary>
        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {
            PopulateSaveStatusOnSheet(batchDTO.ErrorList);
        }

        /// <summary>
        /// SourceId is turned into a sheet row with Conversions.ToInteger, and only the first error
        /// per row is written. Where runs lazily, so rows added inside the loop filter later
        /// errors: errors on rows 4, 4 and 7 put the first row-4 description on row 4 and row 7's
        /// on row 7.
        /// </summary>
        protected virtual void PopulateSaveStatusOnSheet(List<ErrorMessageDTO> errList)
        {
            var shownList = new List<int>();
            foreach (var err in errList.Where(errorMessage1 => !shownList.Contains(Conversions.ToInteger(errorMessage1.SourceId))))
            {
                SpreadsheetIOAPI.PutValue<TDTO>(Conversions.ToInteger(err.SourceId), x => x.UpdateStatus, err.Description);
                shownList.Add(Conversions.ToInteger(err.SourceId));
            }
        }

        /// <summary>
        /// Runs range validation, including the discontinued check, and returns at the first
        /// reported error.
        /// </summary>
        protected virtual void InternalPrint(string reportName, IDocumentLayoutBrowse browseLayout, string itemName, Expression<Func<TDTO, object>> primaryRange,Prilelia.Excelerator.UI.Printing.PrintItemSelection printItemSelection)
        {
            var errList = ValidateRanges();
            if (errList.Any())
                return;

        }
    }
}
