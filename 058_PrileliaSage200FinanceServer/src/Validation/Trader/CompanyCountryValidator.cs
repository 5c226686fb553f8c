/*
 * Checks a requested company country code against the country code table and, when segmented
 * addresses are enabled, moves the trader's main address to that country. InternalValidate decides
 * whether a lookup is needed and reports failures; FindCompanyCountryCode runs the filtered query
 * and applies the change.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Common;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
    /// <summary>
    /// Provides validation functions for <see cref="TraderDTO.CompanyCountryCode"/> property when
    /// setting <see cref="TraderDTO"/> entities.
    /// </summary>
    public class CompanyCountryValidator : DTOValidatorBase<TraderDTO>
    {
        /// <summary>
        /// Applies validation against the Trader.
        /// </summary>
        /// <param name="traderDTO">The <see cref="TraderDTO"/> detailing which properties to validate.</param>
        /// <returns>A boolean indicating success.</returns>
        protected override bool InternalValidate(TraderDTO traderDTO)
        {
            Sage.Accounting.TradeLedger.Trader tempTrader = (Sage.Accounting.TradeLedger.Trader)traderDTO.SageObject;

            // A null code means the country is not being set, so validation passes without a
            // lookup.
            if (traderDTO.CompanyCountryCode != null)
            {
                // The untrimmed DTO code is compared, so "GB " against "GB" still triggers a
                // lookup of "GB", which then finds no difference and changes nothing.
                if ((traderDTO.CompanyCountryCode ?? "") != (tempTrader.MainAddress.AddressCountryCode.Code ?? ""))
                {
                    if (FindCompanyCountryCode(tempTrader, traderDTO.CompanyCountryCode.TrimEnd()) == false)
                    {
                        // An unknown code fails validation, with the trimmed code as the message
                        // parameter.
                        this.AddMessage("TradingValidator.InvalidCompanyCountryCode", traderDTO.CompanyCountryCode.TrimEnd());
                        return false;
                    }
                }
            }

            return true;
        }

        private bool FindCompanyCountryCode(Sage.Accounting.TradeLedger.Trader trader, string companyCountryCode)
        {
            SystemSetting systemSetting = SystemSettingFactory.Factory.Fetch();
            CountryCodes countryCodes = CountryCodesFactory.Factory.CreateNew();
            countryCodes.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", companyCountryCode));

            if (countryCodes.First == null)
            {
                return false;
            }
            else
            {
                if ((trader.MainAddress.AddressCountryCode.Code ?? "") != (countryCodes.First.Code ?? ""))
                {
                    // A valid code passes even when segmented addresses are off, but it is then
                    // not stored on the address.
                    if (systemSetting.UseSegmentedAddress)
                    {
                        trader.MainAddress.AddressCountryCode = countryCodes.First;
                        trader.MainAddress.IsDirty = true;
                    }
                }
            }

            return true;
        }
    }
}
