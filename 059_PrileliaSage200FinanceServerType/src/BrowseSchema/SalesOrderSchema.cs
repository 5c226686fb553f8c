namespace Prilelia.Sage200.Finance.Server.Types.BrowseSchema
{
    /// <summary>
    /// The fields of the sales order browse.
    /// </summary>
    public class SalesOrderSchema
    {
        public static string DocumentNo { get { return "DocumentNo"; } }
        public static string DocumentStatus { get { return "DocumentStatus"; } }
    }
}
