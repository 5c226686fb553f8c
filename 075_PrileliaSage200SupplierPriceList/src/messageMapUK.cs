namespace Prilelia.Sage200.SupplierPriceList.Server
{
    /// <summary>
    /// The supplier price list module's messages: MessageSource reads the resources named after
    /// this class (messageMapUK.resx).
    /// </summary>
    public class messageMapUK
    {
    }
}
