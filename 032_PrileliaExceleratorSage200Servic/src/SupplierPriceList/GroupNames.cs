/*
 * Header and detail group name strings for supplier price lists.
 */
namespace Prilelia.Excelerator.Sage200.Services.SupplierPriceList
{
	public static class GroupNames
	{
		public const string Header = "Header";
		public const string Detail = "Detail";
	}
}
