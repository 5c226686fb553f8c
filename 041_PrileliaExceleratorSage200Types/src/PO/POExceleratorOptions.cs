/*
 * Option key string for the NoOfRequestedDates setting.
 */
namespace Prilelia.Excelerator.Sage200.Types.PO
{
    public static class POExceleratorOptions
    {
        public const string NoOfRequestedDates = "NoOfRequestedDates";
    }
}
