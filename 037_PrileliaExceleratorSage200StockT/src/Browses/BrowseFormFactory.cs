/*
 * Builds browse forms and lets a browse adjust each new form's size and title before the form is
 * returned.
 */
using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;

namespace Prilelia.Excelerator.Sage200.StockTransfers.Browses
{
    public class BrowseFormFactory : IBrowseFormFactory
    {
        public IBrowseForm CreateBrowseForm()
        {
            var browseForm = new BrowseForm();
            ChangeForm(browseForm);
            return browseForm;
        }

        /// <summary>
        /// The default does nothing, so each form keeps its own settings.
        /// </summary>
        public Action<BrowseForm> ChangeForm { get; set; } = _ => { };
    }
}
