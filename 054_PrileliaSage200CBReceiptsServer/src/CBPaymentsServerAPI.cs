/*
 * Adapts the cash book receipts server API to payments by overriding a few inherited members: the
 * cash book type text, the licence classes, the bank entry type and the project item lookup. The
 * constructor forwards its services to the base class unchanged. Other behaviour is inherited.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server;
using Prilelia.API.Common.Licence;
using Prilelia.Sage200.Server;
using Sage.Accounting;
using Sage.Accounting.Common;
using Prilelia.Sage200.Types;
using Sage.Accounting.ProjectCosting;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public class CBPaymentsServerAPI : CBReceiptsServerAPI
    {
        #region constructors
        public CBPaymentsServerAPI(ICBServiceAggregate cbServiceAggregate, IPrintingService printingService = null)
            : base(cbServiceAggregate, printingService)
        {
        }
        #endregion constructors

        #region licence service

        protected override string CashBookType
        {
            get
            {
                // Fixed text naming the payment cash book type for the base class.
                return "Cash Book Payment";
            }
        }

        protected override LicenceService LicenceServiceFactory()
        {
            // Supplies the payment licence types as type arguments to the shared base factory.
            return base.InternalLicenceServiceFactory<CBPaymentsExLicence, CBPaymentsLicence>();
        }

        #endregion licence service

        #region BanKEntryType

        public override BankEntryTypeEnum ModuleType
        {
            get { return BankEntryTypeEnum.Payment; }
        }

        #endregion BanKEntryType

        #region ProjectItems

        public override List<ProjectItemForBrowse> GetProjectItems(string projectCode, bool asCostOrRevenue)
        {
            RegisterInstancesAndReset();
            // Queries with the cash book integration option, passing the project code and
            // asCostOrRevenue through unchanged.
            return ProjectItemSDAO.GetProjectItems(projectCode, PCIntegrationOptionTypeEnum.CashBook, asCostOrRevenue);
        }

        #endregion ProjectItems
    }
}
