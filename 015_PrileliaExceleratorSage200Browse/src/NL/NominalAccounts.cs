/*
 * Abstract nominal account browse. ConfigureBrowse sets up six display columns, multi-selection
 * and the caption. GetData pulls the full list from the injected NL services, and
 * PrimaryColumnValue uses the Reference as each row's key value. Subclasses inherit all of this
 * setup.
 */
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses.NL
{
    public abstract class NominalAccounts : Prilelia.Excelerator.UI.BrowseCore.SimpleBrowseBase<NominalAccountBrowseDTO>
    {
        protected readonly INLBrowseServices NLBrowseServices;

        public NominalAccounts(INLBrowseServices nlBrowseServices, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            // Fails fast at construction, so the readonly field can never hold null when GetData
            // runs.
            this.NLBrowseServices = nlBrowseServices ?? throw new ArgumentNullException(nameof(nlBrowseServices));
        }

       

        /// <summary>
        /// Writes straight into ItemSource without creating it, so ItemSource must already be set
        /// before this is called.
        /// </summary>
        protected override void ConfigureBrowse()
        {
            var factory = new Prilelia.Excelerator.UI.BrowseCore.ColumnFactory<NominalAccountBrowseDTO>();
            // Columns appear in the order they are added. Cost Centre and Department show the Code
            // of the nested objects rather than the objects themselves.
            base.ItemSource.PropertiesToDisplay.Add(factory.Create("Reference", (System.Linq.Expressions.Expression<Func<NominalAccountBrowseDTO, object>>)(x => x.Reference)));            
            base.ItemSource.PropertiesToDisplay.Add(factory.Create("Cost Centre", (System.Linq.Expressions.Expression<Func<NominalAccountBrowseDTO, object>>)(x => x.CostCentre.Code)));
            base.ItemSource.PropertiesToDisplay.Add(factory.Create("Department", (System.Linq.Expressions.Expression<Func<NominalAccountBrowseDTO, object>>)(x => x.Department.Code)));
            base.ItemSource.PropertiesToDisplay.Add(factory.Create("Nominal Name", (System.Linq.Expressions.Expression<Func<NominalAccountBrowseDTO, object>>)(x => x.Name)));
            base.ItemSource.PropertiesToDisplay.Add(factory.Create("Account Type", (System.Linq.Expressions.Expression<Func<NominalAccountBrowseDTO, object>>)(x => x.Type)));
            base.ItemSource.PropertiesToDisplay.Add(factory.Create("Reporting Category Description", (System.Linq.Expressions.Expression<Func<NominalAccountBrowseDTO, object>>)(x => x.ReportingCategoryDescription)));


            this.IsMultiSelectionAllowed = true;

            base.ItemSource.Caption = "Nominal Accounts";
        }

        protected override bool SupportsV2FilterAnticipation => true;

        /// <summary>
        /// The Reference, which is also the first column, serves as the row's primary value.
        /// </summary>
        protected override string PrimaryColumnValue(NominalAccountBrowseDTO dto)
        {
            return dto.Reference;
        }

       

        private void SetItemSource()
        {
            if (this.ItemSource == null)
            {
                base.ItemSource = new ItemSource<NominalAccountBrowseDTO>();
            }
        }

        /// <summary>
        /// Each call goes back to the service, because nothing is cached here.
        /// </summary>
        protected override IList<NominalAccountBrowseDTO> GetData()
        {
            return this.NLBrowseServices.GetNominalAccounts();
        }
    }
}
