namespace Prilelia.Sage200.Finance.Server.SOP
{
    /// <summary>
    /// Data access to sales quotations; it shares the order members of ISOPDAOBase.
    /// </summary>
    public interface ISalesQuotationDAO : ISOPDAOBase
    {
    }
}
