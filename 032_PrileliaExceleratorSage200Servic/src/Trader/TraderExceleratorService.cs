/*
 * Base for trader sheet services: it writes a list of DTOs onto the sheet while publishing
 * progress, and reports any failure as an exception event instead of throwing. It also loads the
 * sheet as TBase and copies the SavedValidatedImmediately option onto the loaded trader DTO before
 * returning it.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Services.Master;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Services.Trader
{
	public abstract class TraderExceleratorService<TBase, TDTO> : MasterExceleratorServices<TDTO> where TBase : MasterBaseDTO where TDTO : MasterDTO
	{
		protected TraderExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
		{
		}

		public void PutTraderToSheet(List<TDTO> selectedData, int startIndex, bool isFromDownload)
		{
			try
			{
				EventPublisher.Publish(new ShowProgressEvent("Putting data"));
				PutDataToSheet(selectedData, startIndex, isFromDownload);
			}
			catch (Exception ex)
			{
				// On failure, a progress event with no message is published before the exception
				// event, and the exception is not rethrown to the caller.
				EventPublisher.Publish(new ShowProgressEvent());
				EventPublisher.Publish(new AppExceptionEvent(ex));
			}
		}

		protected override MainBusinessDTO InternalLoadSheet()
		{
			TraderBaseDTO traderBaseDTO = SpreadsheetIOAPI.LoadSheet<TBase>() as TraderBaseDTO;
			traderBaseDTO.SavedValidatedImmediately = OptionsConfigurationService.GetBooleanValue("SavedValidatedImmediately");
			return traderBaseDTO;
		}
	}
}
