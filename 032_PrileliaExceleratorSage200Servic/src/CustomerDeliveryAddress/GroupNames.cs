/*
 * Group name strings for customer delivery addresses, internal to this assembly since the class
 * has no access modifier.
 */
namespace Prilelia.Excelerator.Sage200.Services.CustomerDeliveryAddress
{
    static class GroupNames
    {
        internal const string CustomerItem = "CustomerItem";
        internal const string DeliveryAddress = "DeliveryAddress";
        internal const string VATDetails = "VATDetails";
    }
}
