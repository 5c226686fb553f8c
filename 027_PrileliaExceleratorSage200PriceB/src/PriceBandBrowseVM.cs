/*
 * Browse view model that can carry the download parameters of a price band, passing the browse
 * service and event publisher to its base.
 */
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using System;
using Prilelia.DTO.Base.Interfaces;
using Autofac.Events;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI
{
	class PriceBandBrowseVM : BasicBrowseViewModel
	{
		public PriceBandDownloadParameters DownloadParameters;

		/// <summary>
		/// Leaves DownloadParameters null.
		/// </summary>
		public PriceBandBrowseVM(IBrowseService browseService, Autofac.Events.IEventPublisher eventPublisher) : base(browseService, eventPublisher)
		{
		}

		public PriceBandBrowseVM(PriceBandDownloadParameters downloadParameters, IBrowseService browseService, Autofac.Events.IEventPublisher eventPublisher) : base(browseService, eventPublisher)
		{
			// Rejects null parameters with ArgumentNullException.
			this.DownloadParameters = downloadParameters ?? throw new ArgumentNullException(nameof(downloadParameters));
		}
	}

}
