/*
 * A browse view model set up to show the OK button set, with the cancel button captioned "Close"
 * and given an empty tooltip. All loading and browsing behaviour comes from BasicBrowseViewModel.
 */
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
    public class NLReconAllocationsVM : BasicBrowseViewModel
    {
		public NLReconAllocationsVM(IBrowseService browseService, IEventPublisher eventPublisher) : base(browseService, eventPublisher)
		{
			this.Buttons = MessageBoxWindowButtons.OK;
			this.CancelButtonCaption = "Close";
			this.CancelButtonTooltip = "";
		}
	}
}
