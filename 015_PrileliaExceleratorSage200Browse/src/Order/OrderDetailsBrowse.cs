/*
 * Browse for viewing an order's lines and deleting them. The non-generic base holds the order,
 * makes LineNumber mandatory, picks the default columns and builds an OrderDetailsBrowseForm. The
 * generic subclass takes the available fields from TDetail's metadata, relabels URN and
 * LineNumber, drops Quantity, and creates an OrderDetailsBrowseVM for the order. The Factory
 * delegate creates a browse from an order alone.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    /// <inheritdoc />
    /// <summary>
    /// The base <see cref="T:Prilelia.Excelerator.UI.Views.AdvBrowseForm" /> view for viewing and deleting details from the original sales order using a browse, like look up grid
    /// </summary>
    public abstract class OrderDetailsBrowse<TDetail> : OrderDetailsBrowse
        where TDetail : OrderStandardItemDTO
    {
        protected OrderDetailsBrowse(INewBrowseParams newBrowseParams, OrderDTO order) : base(newBrowseParams, order)
        {
        }

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs) => Task.Run(() =>
        {
            var browseMetadata = InternalGetAvailableFieldsDTO<TDetail>();
            // First throws InvalidOperationException if TDetail's metadata has no field of that
            // name.
            browseMetadata.First(x => x.Name == "URN").FriendlyName = "URN";
            browseMetadata.First(x => x.Name == "LineNumber").FriendlyName = "Seq";
            // FindIndex returns -1 when there is no Quantity field, and RemoveAt(-1) then throws
            // ArgumentOutOfRangeException.
            browseMetadata.RemoveAt(browseMetadata.FindIndex(x => x.Name == "Quantity"));//we cannot edit the quantity only delete all of a detail or part of a detail
            return browseMetadata;
        });

        /// <inheritdoc />
        protected override BasicBrowseViewModel ViewModelFactory() => new OrderDetailsBrowseVM<TDetail>(Order, this, EventPublisher);

        /// <summary>
        /// Casts ViewModel to the type ViewModelFactory creates; any other type throws
        /// InvalidCastException.
        /// </summary>
        protected OrderDetailsBrowseVM<TDetail> DeleteVM() => (OrderDetailsBrowseVM<TDetail>)ViewModel;
    }

    /// <inheritdoc />
    public abstract class OrderDetailsBrowse : BrowseBaseNew<OrderDeletionSettings>
    {
        protected readonly OrderDTO Order;

        public OrderDetailsBrowse(INewBrowseParams newBrowseParams, OrderDTO order) : base(newBrowseParams)
        {
            Order = order ?? throw new ArgumentNullException(nameof(order));
        }

        protected override List<string> MandatoryFields
        {
            get
            {
                // Only LineNumber is mandatory; the generic subclass shows it with the friendly
                // name Seq.
                var mandatory = new[] { "LineNumber" };
                return mandatory.ToList();
            }
        }

        protected override AdvBrowseForm BrowseFormFactory()
        {
            return new OrderDetailsBrowseForm();
        }

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            // Maps field names to column positions; positions 3 and 6 are not assigned here.
            var defaultColumnIndexex = new Dictionary<string, int>
            {
                {"CodeOrDescription", 1},
                {"Warehouse", 2},
                {"ItemDescription", 4},
                {"LineQuantity", 5},
                {"Unit", 7},
                {"LineGross", 8}
            };
            return SetDefaultFieldsToList(allFields, defaultColumnIndexex);
        }

        /// <summary>
        /// Delegate shape for creating a browse given only an order.
        /// </summary>
        public delegate OrderDetailsBrowse Factory(OrderDTO order);
    }
}
