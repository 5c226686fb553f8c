/*
 * Lists the companies returned by ISageApplication.GetAvailableCompanies whenever GetData runs.
 * ConfigureBrowse shows them in a single "Company" column captioned "Sage Companies".
 * PrimaryColumnValue gives the chosen company's Name as the value of the browse.
 */
using System.Collections.Generic;
using Prilelia.API.Types.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;
using ISageApplication = Prilelia.API.Types.Interfaces.ISageApplication;

namespace Prilelia.Excelerator.Sage200.Standard
{
    /// <summary>
    /// The company picker of a sheet's company range: the Sage 200 companies the user can reach;
    /// the company's name goes into the cell.
    /// </summary>
    public class BrowseCompany : SimpleBrowseBase<CompanyDetailDTO>, IBrowseCompany
    {
        private readonly ISageApplication _sageApplication;

        public BrowseCompany(IBrowseExceleratorBaseParams browseParams, ISageApplication sageApplication) : base(browseParams)
        {
            // No null check; the application is first used when GetData runs.
            _sageApplication = sageApplication;
        }

        protected override bool SupportsV2FilterAnticipation => true;

        protected override IList<CompanyDetailDTO> GetData()
        {
            return _sageApplication.GetAvailableCompanies();
        }

        protected override void ConfigureBrowse()
        {
            // Name is the only column shown.
            ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Company", x => x.Name));
            ItemSource.Caption = "Sage Companies";
        }

        /// <summary>
        /// The returned value is the same Name that the column displays.
        /// </summary>
        protected override string PrimaryColumnValue(CompanyDetailDTO dto)
        {
            return dto.Name;
        }
    }
}
