namespace Prilelia.Sage200.Finance.Server.Types.BrowseSchema
{
    /// <summary>
    /// The fields of the supplier browse.
    /// </summary>
    public class SupplierSchema
    {
        public static string Reference { get { return "Reference"; } }
        public static string Name { get { return "Name"; } }
        public static string ShortName { get { return "ShortName"; } }
    }
}
