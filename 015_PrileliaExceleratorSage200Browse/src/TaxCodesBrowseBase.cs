/*
 * A simple tax code browse with a fixed column set, filled from the browse services server with
 * the filter given to the constructor. ConfigureBrowse builds Code, Name and Rate columns and sets
 * the caption; GetData supplies the rows; the chosen code's Name is written into the current
 * range's column at the selected line, and each row is identified by its Code.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class TaxCodesBrowseBase : SimpleBrowseBaseWithBrowseService<TaxCodeDTO>
    {
 
        /// <summary>
        /// Set once in the constructor and passed unchanged to every GetTaxCodes call.
        /// </summary>
        TaxCodeFilter _taxCodeFilter;

 

        /// <summary>
        /// Fixed window size of 350 wide by 550 high.
        /// </summary>
        protected override int OverrideWidth => 350;

        protected override int OverrideHeight => 550;

        /// <summary>
        /// The setter is private and never used here, so this is null unless a subclass overrides
        /// it, and the caption then stays "Tax Codes".
        /// </summary>
        protected virtual string FormCaption { get; private set; }

        public TaxCodesBrowseBase(IBrowseServiceParams browseServiceParams, TaxCodeFilter taxCodeFilter) : base(browseServiceParams)
        {
  
            _taxCodeFilter = taxCodeFilter;
        }



        protected override bool SupportsV2FilterAnticipation { get; } = true;

        protected override void ConfigureBrowse() 
        {
            List<ColumnDetails> propertyList = new List<ColumnDetails>();
            AddColumns(propertyList);
            // The column list is built again and replaced as a whole, so repeated calls do not add
            // duplicate columns.
            ItemSource.PropertiesToDisplay = propertyList;
            ItemSource.Caption = "Tax Codes";
            if (!String.IsNullOrWhiteSpace(FormCaption))
            {
                ItemSource.Caption = FormCaption;
            }
        }

        void AddColumns(List<ColumnDetails> propertyList)
        {
            ColumnFactory<TaxCodeDTO> cf = new ColumnFactory<TaxCodeDTO>();

            // Code is sized to its content; Name and Rate take 50% each of the width that is left.
            propertyList.Add(cf.Create("Code", x => x.Code)                            
                               .SetColumnWidthType(ColumnDetails.DataGridUnitType.Auto));

            propertyList.Add(cf.Create("Name", x => x.Name)
                               .SetColumnWidthType(ColumnDetails.DataGridUnitType.Percentage50));

            propertyList.Add(cf.Create("Rate", x => x.Rate)
                               .SetColumnWidthType(ColumnDetails.DataGridUnitType.Percentage50));

        }

        protected override IList<TaxCodeDTO> GetData()
        {
            return BrowseServicesServer.GetTaxCodes(_taxCodeFilter);
        }

        /// <summary>
        /// Each row is identified by its tax code.
        /// </summary>
        protected override string PrimaryColumnValue(TaxCodeDTO dto) { return dto.Code.ToString(); }

        protected override void CopyResults(int lineIndex, TaxCodeDTO resultSet) 
        {
            // Writes the Name, not the Code, into the column named by the current range.
            base.SpreadsheetIOAPI.PutValue(lineIndex, base.CurrentRange.RangeName, resultSet.Name);
        }
    }
}
