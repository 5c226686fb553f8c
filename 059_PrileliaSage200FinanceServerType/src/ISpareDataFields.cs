/*
 * Lets any implementing type expose one read-write SpareDataDTO through a common property.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    public interface ISpareDataFields
    {
        SpareDataDTO SpareData { get; set; }
    }
}
