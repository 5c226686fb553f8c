/*
 * A browse view model with a flag for showing fully allocated transactions. Every change
 * notification for that flag reloads the initial data.
 */
using System;
using Autofac.Events;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;
using Prilelia.Excelerator.UI;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.Sage200.UI.NominalReconciliation
{
    public class NLReconTransVM : BasicBrowseViewModel
    {
        Boolean _showFullyAllocatedTransactions;

        public NLReconTransVM(IBrowseService browseService, IEventPublisher eventPublisher) : base(browseService, eventPublisher)
		{
            // The property name string must match the one the setter passes to SetPropertyValue,
            // or the reload never runs.
            PropertyChangedSubscription.Create(this, "ShowFullyAllocatedTransactions", async(_, e) => await LoadInitialData());

        }

        public Boolean ShowFullyAllocatedTransactions
        {
            get => _showFullyAllocatedTransactions;
            set => SetPropertyValue(value, ref _showFullyAllocatedTransactions, "ShowFullyAllocatedTransactions");
        }
    }


}
