/*
 * Browse that lists credit bureaus fetched from the browse services server, shows them in four
 * columns and writes the chosen bureau's Name back to the sheet. ConfigureBrowse creates the item
 * source if it is missing and adds the columns only once, guarded by _isDone. GetData supplies the
 * rows, and CopyResults puts the selected bureau's Name at the given line of the current range.
 */
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class CreditBureaus : SimpleBrowseBase<BureauDTO>
    {
        protected readonly IBrowseServicesServer _browseServicesServer;
        protected override bool SupportsV2FilterAnticipation { get; } = true;

        public CreditBureaus(IBrowseServiceParams browseServicesServer) : base(browseServicesServer)
        {
            _browseServicesServer = browseServicesServer.BrowseServicesServer;
        }

        /// <summary>
        /// Set after the first full ConfigureBrowse, so repeated calls don't append a second copy
        /// of each column.
        /// </summary>
        private bool _isDone = false;

        protected override IList<BureauDTO> GetData()
        {
            return _browseServicesServer.GetCreditBureau();
        }

        protected override void ConfigureBrowse()
        {
            if (this.ItemSource == null)
            {
                this.ItemSource = new Prilelia.Excelerator.Types.Browse.ItemSource<BureauDTO>();
            }

            if (_isDone)
            { return; }

            this.ItemSource.PropertiesToDisplay.Add(this.ColumnFactory.Create(nameof(BureauDTO.Name), x => x.Name));
            this.ItemSource.PropertiesToDisplay.Add(this.ColumnFactory.Create("Website", x => x.WebSite));
            this.ItemSource.PropertiesToDisplay.Add(this.ColumnFactory.Create("Checking URL", x => x.CheckingURL));
            this.ItemSource.PropertiesToDisplay.Add(this.ColumnFactory.Create("Is Default", x => x.IsDefault));
            this.ItemSource.Caption = "Bureaus";

            _isDone = true;
        }

        /// <summary>
        /// Name serves as the primary column, matching what CopyResults writes to the sheet.
        /// </summary>
        protected override string PrimaryColumnValue(BureauDTO dto)
        {
            return dto.Name;
        }

        protected override void CopyResults(int useIndex, BureauDTO resultSet)
        {
            this.SpreadsheetIOAPI.PutValue(useIndex, CurrentRange.RangeName, resultSet.Name);
        }
    }
}
