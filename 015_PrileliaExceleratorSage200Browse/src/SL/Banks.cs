/*
 * Abstract bank browse. ConfigureBrowse first makes sure an ItemSource exists, then adds seven
 * bank columns and the caption only once. A flag stops repeated calls from duplicating the
 * columns, and PrimaryColumnValue takes the account number as each row's key.
 */
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using System;

namespace Prilelia.Excelerator.Sage200.Browses.SL
{
    public abstract class Banks : Prilelia.Excelerator.UI.BrowseCore.SimpleBrowseBase<BankDTO>
    {
        /// <summary>
        /// Set after the first full configuration, so later ConfigureBrowse calls only re-check
        /// ItemSource.
        /// </summary>
        private bool _isDone;

        protected Banks(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        /// <summary>
        /// Virtual with a private setter, so a subclass can change the caption only by overriding
        /// the getter; otherwise it stays null.
        /// </summary>
        protected virtual string FormCaption { get; private set; }

        protected override void ConfigureBrowse()
        {
            SetItemSource();

            if (!_isDone)
            {
                var factory = new Prilelia.Excelerator.UI.BrowseCore.ColumnFactory<BankDTO>();
                // The Reference column shows the Id, while the primary value below comes from
                // AccountNumber.
                base.ItemSource.PropertiesToDisplay.Add(factory.Create("Reference", (System.Linq.Expressions.Expression<Func<BankDTO, object>>)(x => x.Id)));
                base.ItemSource.PropertiesToDisplay.Add(factory.Create("Name", (System.Linq.Expressions.Expression<Func<BankDTO, object>>)(x => x.Name)));
                base.ItemSource.PropertiesToDisplay.Add(factory.Create("Description", (System.Linq.Expressions.Expression<Func<BankDTO, object>>)(x => x.Description)));
                base.ItemSource.PropertiesToDisplay.Add(factory.Create("Sort Code", (System.Linq.Expressions.Expression<Func<BankDTO, object>>)(x => x.SortCode)));
                base.ItemSource.PropertiesToDisplay.Add(factory.Create("Account Number", (System.Linq.Expressions.Expression<Func<BankDTO, object>>)(x => x.AccountNumber)));
                base.ItemSource.PropertiesToDisplay.Add(factory.Create("Account Type", (System.Linq.Expressions.Expression<Func<BankDTO, object>>)(x => x.AccountType)));
                base.ItemSource.PropertiesToDisplay.Add(factory.Create("Currency", (System.Linq.Expressions.Expression<Func<BankDTO, object>>)(x => x.Currency)));


                base.ItemSource.Caption = FormCaption;

                base.ItemSource.Caption = "Bank Details";

                _isDone = true;
            }
        }

        protected override bool SupportsV2FilterAnticipation => true;

        protected override string PrimaryColumnValue(BankDTO dto)
        {
            return dto.AccountNumber;
        }
       

        /// <summary>
        /// Virtual so that a subclass can provide its own ItemSource; an existing one is kept, and
        /// only a null one is replaced.
        /// </summary>
        protected virtual void SetItemSource()
        {
            if (this.ItemSource == null)
            {
                base.ItemSource = new ItemSource<BankDTO>();
            }
        }
    }
}
