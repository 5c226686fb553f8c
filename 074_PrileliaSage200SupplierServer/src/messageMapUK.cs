namespace Prilelia.Sage200.Supplier.Server
{
    /// <summary>
    /// The supplier module's messages: MessageSource reads the resources named after this class
    /// (messageMapUK.resx).
    /// </summary>
    public class messageMapUK
    {
    }
}
