/*
 * An abstract browse over trader accounts of type T, customer or supplier. ConfigureBrowse makes
 * sure an ItemSource exists, then adds seven account columns and the caption, but only on its
 * first call. Rows are identified by AccountReference; subclasses provide the data and the
 * write-back.
 */
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Browses
{
    /// <summary>
    /// This basic browse shows a standard trader - customer or supplier - account list.
    /// </summary>
    public abstract class TraderAccountsBrowseBaseNew<T> : SimpleBrowseBase<T> where T : TraderForBrowseDTO
    {

        /// <summary>
        /// Becomes true after the first full configuration, so repeated ConfigureBrowse calls do
        /// not add the columns again.
        /// </summary>
        bool _isSet;
        /// <summary>
        /// The setter is private and never used here, so subclasses must override this to give a
        /// caption; otherwise the caption is set to null.
        /// </summary>
        protected virtual string FormCaption { get; private set; }

        public TraderAccountsBrowseBaseNew(IBrowseServiceBaseParams browseServiceBaseParams
                                         ) : base(browseServiceBaseParams)
        {
            
        }

        protected override void ConfigureBrowse()
        {

            // Runs on every call, before the guard, but only creates an ItemSource when none
            // exists.
            SetItemSource();

            if (_isSet) return;

            // Columns are added to the existing PropertiesToDisplay, so any a subclass put there
            // in SetItemSource come first.
            ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("A/C Ref.", x => x.AccountReference));
            ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Short Name", x => x.ShortName));
            ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Name", x => x.AccountName));
            ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Telephone", x => x.Telephone));
            ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Post Code", x => x.Postcode));
            ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Hold", x => x.OnHold));
            ItemSource.PropertiesToDisplay.Add(ColumnFactory.Create("Balance", x => x.Balance));

            ItemSource.Caption = FormCaption;

            _isSet = true;



        }
         

        protected override bool SupportsV2FilterAnticipation { get { return true; } }

        /// <summary>
        /// Each row is identified by its account reference.
        /// </summary>
        protected override string PrimaryColumnValue(T dto) { return dto.AccountReference; }

        /// <summary>
        /// Virtual so that a subclass can supply its own ItemSource before the columns are added.
        /// </summary>
        protected virtual void SetItemSource()
        {
            if (ItemSource == null) { ItemSource = new ItemSource<T>(); }
        }

    }
}
