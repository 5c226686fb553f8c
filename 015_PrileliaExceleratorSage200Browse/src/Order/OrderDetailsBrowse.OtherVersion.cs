/*
 * Ties the order details browse to one detail DTO type. Its fields come from TDetail's metadata,
 * with two relabelled and Quantity removed, and its view model is created typed to TDetail so
 * DeleteVM can cast it back.
 */
namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    using Prilelia.DTO.Base.MetaData;
    using Prilelia.DTO.Base.Models;
    using Prilelia.Excelerator.Types.Browse;
    using Prilelia.Excelerator.UI.BrowseCore;
    using Prilelia.Excelerator.UI.ViewModels;
    using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
    using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
    using System.Linq;
    using System.Threading.Tasks;
    using System.Collections.Generic;

    public abstract class OrderDetailsBrowse<TDetail> : OrderDetailsBrowse
        where TDetail : OrderStandardItemDTO
    {

        protected OrderDetailsBrowse(INewBrowseParams newBrowseParams, OrderDTO order) : base(newBrowseParams, order)
        {
        }

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            return Task.Run(() =>
            {
                List<BrowseMetadata> allFields = this.InternalGetAvailableFieldsDTO<TDetail>();

                // First throws if TDetail has no field named URN or LineNumber.
                allFields.First(x => x.Name == "URN").FriendlyName = "URN";

                allFields.First(x => x.Name == "LineNumber").FriendlyName = "Seq";

                // FindIndex returns -1 when Quantity is absent, and RemoveAt then throws.
                allFields.RemoveAt(allFields.FindIndex(x => x.Name == "Quantity"));

                return allFields;
            });
        }


        protected override BasicBrowseViewModel ViewModelFactory()
        {
            return new OrderDetailsBrowseVM<TDetail>(this.Order, this, ((BrowseServiceBase<OrderDeletionSettings>)this).EventPublisher);
        }

        /// <summary>
        /// This cast works only while ViewModelFactory creates the view model.
        /// </summary>
        protected OrderDetailsBrowseVM<TDetail> DeleteVM()
        {
            return (OrderDetailsBrowseVM<TDetail>)this.ViewModel;
        }
    }
}
