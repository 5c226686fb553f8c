/*
 * Group name strings for supplier data; the payment value contains a space.
 */
namespace Prilelia.Excelerator.Sage200.Services.Suppliers
{
    public static class GroupNames
    {
        public const string Bank = "Bank";
        public const string SupplierPayment = "Supplier Payment";
    }
}
