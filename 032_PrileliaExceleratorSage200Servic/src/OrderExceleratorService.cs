/*
 * Loads an order spreadsheet into a typed DTO tree and applies option-driven import settings to
 * each order before returning it. InternalLoadSheet reads the sheet and the options once, then,
 * for every child order, sets its import flags and drops zero-quantity lines through
 * RemoveZeroQuantityItems. Orders are marked header-only when IsDetailExists finds no detail
 * column in the range group status cache. The progress display is hidden whether loading succeeds
 * or throws.
 */
using System.Collections.Generic;
using System.Linq;
using JetBrains.Annotations;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services
{
	public abstract class OrderExceleratorService<THeader, TDetail, TBase> : ExceleratorServicesBase
		where THeader : OrderDTO
		where TDetail : OrderStandardItemDTO
		where TBase : ExtendedMainBusinessDTO
	{
		/// <summary>
		/// Read only by IsDetailExists to learn which detail columns the sheet maps.
		/// </summary>
		private readonly IReadonlyRangeGroupStatusCache _groupStatusCache;

		public OrderExceleratorService([NotNull] IExceleratorServicesBaseParams servicesBaseParams)
			: base(servicesBaseParams)
		{
			_groupStatusCache = servicesBaseParams.RangeGroupStatusCache;
		}


		/// <summary>
		/// Only when the IgnoreZeroValueLine option is on, this removes lines with a null or zero
		/// quantity, changing the order's children in place.
		/// </summary>
		protected virtual void RemoveZeroQuantityItems([NotNull] THeader salesOrderDto)
		{
			if (OptionsConfigurationService.GetBooleanValue("IgnoreZeroValueLine"))
			{
				//Get line items from the DTO
				var children = (BusinessListBase<TDetail>)salesOrderDto.Children;
				//Remove lines without a quantity or with a zero quantity
				var zeroItems = children
					.Where(x => !x.LineQuantity.HasValue || x.LineQuantity.Value == 0)
					.ToList();
				// The matches are copied with ToList first, so removing them does not change the
				// collection while it is being enumerated.
				foreach (var zeroItem in zeroItems)
					children.Remove(zeroItem);
			}
		}

		protected override MainBusinessDTO InternalLoadSheet()
		{
			try
			{
				var mainBusinessDto = SpreadsheetIOAPI.LoadSheet<TBase>();
				var ignoreBlankDocument = OptionsConfigurationService.GetBooleanValue("IgnoreWithoutDetails");
				var ignoreZeroLineQty = OptionsConfigurationService.GetBooleanValue("IgnoreZeroValueLine");
				var validateCustomerOrderDuplication = OptionsConfigurationService.GetEnumValue<Prilelia.Sage200.Finance.Server.Types.OrderProcessing.ValidateCustomerOrderNo>(
					"ValidateDuplicateOrExistingCustomerOrderNumber",
					Prilelia.Sage200.Finance.Server.Types.OrderProcessing.ValidateCustomerOrderNo.No);
				((IOrderBaseDTO)mainBusinessDto).DeleteAllMissingLines = OptionsConfigurationService.GetBooleanValue("DeleteExistingLines");

				// Worked out once before the loop because it depends on the sheet layout, not on
				// each order.
				var isHeaderOnly = !IsDetailExists();

				foreach (OrderDTO dto in mainBusinessDto.Children)
				{
					dto.IgnoreZeroValue = ignoreZeroLineQty;
					RemoveZeroQuantityItems((THeader)dto);

					// Orders with no valid lines are skipped if IgnoreWithoutDetails is on, and
					// cancelled otherwise.
					dto.ActionIfNoValidLines = ignoreBlankDocument ? Prilelia.Sage200.Server.Types.Interfaces.NoValidLinesAction.Skip : Prilelia.Sage200.Server.Types.Interfaces.NoValidLinesAction.Cancel;
					dto.ValidateDuplicateOrExistingCustomerOrderNumber = validateCustomerOrderDuplication;
					dto.IsHeaderOnly = isHeaderOnly;
					dto.CanOverWrite = true;
				}

				return mainBusinessDto;
			}
			finally
			{
				HideProgress();
			}
		}

		/// <summary>
		/// Returns true if a detail Code column is mapped. Otherwise it falls back to
		/// ItemDescription, so a sheet with only description columns still counts as having
		/// details.
		/// </summary>
		protected virtual bool IsDetailExists()
		{
			var cellFromProperty = _groupStatusCache.GetData();
			var codeExists = cellFromProperty.PropertyExists<TDetail>(x => x.Code);

			if (!codeExists)
			{
				var cachedData = _groupStatusCache.GetData();
				var result = cachedData.PropertyExists<TDetail>(x => x.ItemDescription);
				return result;
			}

			return true;
		}
	}
}
