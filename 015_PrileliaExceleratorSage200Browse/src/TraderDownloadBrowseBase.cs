/*
 * Base for trader download browses that builds its form through ExtendedDownloadFormFactory and
 * listens to the form's checkbox. A change stores the tick state, rebuilds the data sources, then
 * rebinds and refreshes the form. Subclasses supply CodeList.
 */
namespace Prilelia.Excelerator.Sage200.Browses
{
    public abstract class TraderDownloadBrowseBase<T> : Prilelia.Excelerator.UI.BrowseCore.SimpleBrowseBase<T>
    {
        public TraderDownloadBrowseBase(Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        public bool CheckBoxTicked { get; set; }

        public abstract System.Collections.Generic.List<string> CodeList();

        protected override Prilelia.Excelerator.Types.Interfaces.IBrowseForm GetBrowseForm()
        {
            // The factory is set here, before the form is created, so the form comes from
            // ExtendedDownloadFormFactory rather than from any factory set earlier.
            if (_browseForm == null)
            {
                BrowseFormFactory = new ExtendedDownloadFormFactory();

                Prilelia.Excelerator.Types.Interfaces.IBrowseForm browseForm = BrowseFormFactory.CreateBrowseForm();

                if (browseForm is IDownloadFormTrader traderOutboundForm)
                {
                    traderOutboundForm.CheckboxValueChanged += OnValueChanged;
                    return traderOutboundForm;
                }
            }

            return _browseForm;
        }

        private void OnValueChanged(bool @checked)
        {
            // Stored first so that SetDataSources sees the new state.
            CheckBoxTicked = @checked;
            SetDataSources();
            BrowseForm.SetDataSource(ItemSource);
            BrowseForm.RefreshData<T>(ItemSource);
        }


        protected override void InternalCopyResults()
        {
            base.InternalCopyResults();
            var browseForm = BrowseForm;
        }
    }
}
