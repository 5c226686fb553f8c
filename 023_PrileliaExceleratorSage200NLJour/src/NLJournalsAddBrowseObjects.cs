/*
 * Attaches browse factories to the Excel metadata fields of journal headers and detail lines, so
 * each field knows which browse to open. The browse properties are filled by Autofac property
 * injection. Each factory lambda reads its property when it is invoked, not when it is assigned,
 * so a property injected after AddBrowseObjects runs is still picked up.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.NL;
using Prilelia.Excelerator.Sage200.NLJournals.Browses;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.NLJournals
{
    public class NLJournalsAddBrowseObjects : S200AddBrowseObjectsBase
    {
        /// <summary>
        /// Set through the property autowiring registered for this class in
        /// NLJournalsObjectBindings; each property stays null until the container fills it.
        /// </summary>
        public NLJournalTaxCodesBrowse TaxCodesBrowse { get; set; }
        public Departments DepartmentsBrowse { get; set; }
        public CostCentres CostCentres { get; set; }
        public TransactionAnalysis TransactionAnalysisesBrowse { get; set; }
        public TaxTypes TaxTypesBrowse { get; set; }
        public JournalTypes JournalTypesBrowse { get; set; }
        public PostingOptions PostingOptionsBrowse { get; set; }
        public NLJournalNominalAccountsBrowse NLJournalNominalAccountsBrowse { get; set; }
        public NLJournalsAddBrowseObjects(IS200AddBrowseObjectsParams objectsParams) : base(objectsParams)
        {
        }
        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            // The account reference field is assigned below in the same pass, so a non-null
            // factory there means the fields were already wired, and the method returns without
            // reassigning any of them.
            if (FindItem<NLJournalDetailDTO>(x => x.NominalAccountDTO.AccountReference, exMetaDataList).BrowseObjectFunc != null) return;

            FindItem<NLJournalDTO>(x => x.JournalType, exMetaDataList).BrowseObjectFunc = () => JournalTypesBrowse;
            // All four date fields share the base class DateBrowse.
            FindItem<NLJournalDTO>(x => x.JournalDate, exMetaDataList).BrowseObjectFunc = () => DateBrowse;
            FindItem<NLJournalDTO>(x => x.ReversingDate, exMetaDataList).BrowseObjectFunc = () => DateBrowse;
            FindItem<NLJournalDTO>(x => x.PostedDate, exMetaDataList).BrowseObjectFunc = () => DateBrowse;
            FindItem<NLJournalDTO>(x => x.RecurringDates, exMetaDataList).BrowseObjectFunc = () => DateBrowse;
            FindItem<NLJournalDTO>(x => x.PostingOptions, exMetaDataList).BrowseObjectFunc = () => PostingOptionsBrowse;


            // Detail-line fields are reached through nested paths such as the nominal account's
            // reference, cost centre and department.
            FindItem<NLJournalDetailDTO>(x => x.NominalAccountDTO.AccountReference, exMetaDataList).BrowseObjectFunc = () => NLJournalNominalAccountsBrowse;
            FindItem<NLJournalDetailDTO>(x => x.NominalAccountDTO.CostCentre, exMetaDataList).BrowseObjectFunc = () => CostCentres;
            FindItem<NLJournalDetailDTO>(x => x.NominalAccountDTO.Department, exMetaDataList).BrowseObjectFunc = () => DepartmentsBrowse;
            FindItem<NLJournalDetailDTO>(x => x.TaxTypeDescription, exMetaDataList).BrowseObjectFunc = () => TaxTypesBrowse;
            // The description and short tax code fields open the same tax code browse.
            FindItem<NLJournalDetailDTO>(x => x.TaxCodeDescription, exMetaDataList).BrowseObjectFunc = () => TaxCodesBrowse;
            FindItem<NLJournalDetailDTO>(x => x.TaxCodeShort, exMetaDataList).BrowseObjectFunc = () => TaxCodesBrowse;
            FindItem<NLJournalDetailDTO>(x => x.TransactionAnalysisCode, exMetaDataList).BrowseObjectFunc = () => TransactionAnalysisesBrowse;
            FindItem<NLJournalDetailDTO>(x => x.TransactionAnalysisCode, exMetaDataList).BrowseObjectFunc = () => TransactionAnalysisesBrowse;
        }
    }
}
