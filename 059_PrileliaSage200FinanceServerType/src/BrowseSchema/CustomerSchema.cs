namespace Prilelia.Sage200.Finance.Server.Types.BrowseSchema
{
    /// <summary>
    /// The fields of the customer browse.
    /// </summary>
    public class CustomerSchema
    {
        public static string Reference { get { return "Reference"; } }
        public static string Name { get { return "Name"; } }
        public static string ShortName { get { return "ShortName"; } }
    }
}
