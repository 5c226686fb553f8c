using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger
{
    /// <summary>
    /// Download options for customers. These add the customer-only group to the trader groups.
    /// </summary>
    public  class CustomerDownloadOptions : TraderDownloadOptions
    {
        /// <summary>
        /// Adding this more than once adds Extra again unless Groups itself rejects
        /// duplicates.
        /// </summary>
        public void IncludeExtra()
        {
            this.Groups.Add(Extra);
            
        }
    }
}
