using Prilelia.Excelerator.Cache;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Standard
{
    /// <summary>
    /// A cache that keeps its entries apart per company, the company being the current one of the
    /// CompanyNameProvider at each call.
    /// </summary>
    public interface IThisCompanyCacheProvider : ICacheProvider
    {
        ICompanyNameProvider CompanyNameProvider { get; set; }
    }
}
