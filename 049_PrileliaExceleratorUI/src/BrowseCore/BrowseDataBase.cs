/*
 * Adds a form factory, the current form and a list of item sources to the browse base. Subclasses
 * must define how the browse is configured and how its data sources are set.
 */
using System.Collections.Generic;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Autofac.Events;
using Prilelia.Excelerator.Types.Ranges;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public abstract class BrowseDataBase : BrowseBase
    {
        protected BrowseDataBase() { }
        protected BrowseDataBase(ISpreadsheetIOAPI spreadsheetIOAPI, IReadonlyRangeGroupStatusCache rangeGroupStatusCache, IEventPublisher eventPublisher) 
            : base(spreadsheetIOAPI, rangeGroupStatusCache, eventPublisher)
        {
        }
        public IBrowseFormFactory BrowseFormFactory { get; set; }

        protected IBrowseForm BrowseForm {get;set;}
        /// <summary>
        /// Created with the object, so Itemsources is never null; the property is read-only, so
        /// subclasses add to this list rather than replace it.
        /// </summary>
        private List<IItemSource> _itemsources= new List<IItemSource>();
        protected List<IItemSource> Itemsources => _itemsources;

        protected abstract void ConfigureBrowse();
        protected abstract void SetDataSources();
    }
}
