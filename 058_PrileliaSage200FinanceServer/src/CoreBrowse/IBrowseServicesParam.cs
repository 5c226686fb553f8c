/*
 * Bundles the data-access objects that BrowseServicesServer needs, so a single constructor
 * argument supplies countries, currencies, banks, tax, project items and project codes.
 */
using Prilelia.Sage200.Finance.Server.ProjectAccounting;

namespace Prilelia.Sage200.Finance.Server.CoreBrowse
{
    public interface IBrowseServicesParam
    {
        ICountrySDAO CountrySDAO { get; }

        ICurrencySDAO CurrencySDAO { get; }

        IBankSDAO BankSDAO { get; }

        ITaxCodesAndTypesSDAO TaxCodesAndTypesSDAO { get; }

        IProjectItemSDAO ProjectItemSDAO { get; }

        IProjectCodeSDAO ProjectCodeSDAO { get; }
    }
}
