/*
 * Abstract delivery address browse. ConfigureBrowse makes sure an ItemSource exists, then adds
 * five address columns and the caption only once, guarded by a flag. The SOP browse services are
 * kept in a protected field for subclasses.
 */
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using System;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.Browses.Trader
{
    public abstract class DeliveryAddresses : Prilelia.Excelerator.UI.BrowseCore.SimpleBrowseBase<DeliveryAddressDTO>
    {
        /// <summary>
        /// Checked for null in the constructor, so subclasses can use it directly.
        /// </summary>
        protected readonly ISOPBrowseServices _sopBrowseServices;

        /// <summary>
        /// Set after the first configuration, so later ConfigureBrowse calls do not add the columns
        /// again.
        /// </summary>
        private bool _isDone;     


        public DeliveryAddresses(ISOPBrowseServices sopBrowseServices, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            _sopBrowseServices = sopBrowseServices ?? throw new ArgumentNullException(nameof(sopBrowseServices));
           
        }

        /// <summary>
        /// A subclass overrides this to name the form; the private setter is never assigned here,
        /// so without an override the caption is null.
        /// </summary>
        protected virtual string FormCaption { get; private set; }

        protected override void ConfigureBrowse()
        {
            SetItemSource();

            if (!_isDone)
            {
                base.ItemSource.PropertiesToDisplay.Add(this.ColumnFactory.Create("Postal Name", (Expression<Func<DeliveryAddressDTO, Object>>)(x => x.PostalName)));
                base.ItemSource.PropertiesToDisplay.Add(this.ColumnFactory.Create("Address1", (Expression<Func<DeliveryAddressDTO, Object>>)(x => x.AddressLine1)));
                base.ItemSource.PropertiesToDisplay.Add(this.ColumnFactory.Create("Address2", (Expression<Func<DeliveryAddressDTO, Object>>)(x => x.AddressLine2)));
                base.ItemSource.PropertiesToDisplay.Add(this.ColumnFactory.Create("Postcode", (Expression<Func<DeliveryAddressDTO, Object>>)(x => x.DeliveryPostcode)));
                base.ItemSource.PropertiesToDisplay.Add(this.ColumnFactory.Create("Contact", (Expression<Func<DeliveryAddressDTO, Object>>)(x => x.Contact)));

                base.ItemSource.Caption = this.FormCaption;

                _isDone = true;
            }
        }

        /// <summary>
        /// Virtual so that a subclass can swap in its own ItemSource; only a null ItemSource is
        /// replaced.
        /// </summary>
        protected virtual void SetItemSource()
        {
            if (this.ItemSource == null)
            {
                base.ItemSource = new ItemSource<DeliveryAddressDTO>();
            }
        }
    }
}
