/*
 * Carries tax code and rate as strings, plus an optional numeric code.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    public interface ITaxCode
    {
        string TaxCode { get; set; }
        string TaxRate { get; set; }
        short? TaxCodeShort { get; set; }
    }
}
