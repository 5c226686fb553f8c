/*
 * Copies the address, telephone, fax, website and credit limit values of a trader DTO onto the
 * Sage trader. Each string field is written only when the DTO supplies a non-null value, with
 * trailing whitespace removed, so null means leave unchanged while an empty string clears the
 * field. PopulateMainAddress handles the contact fields and PopulateTraderAccount the credit
 * limit; both run on every call.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Common;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
    /// <summary>
    /// Provides validation functions when creating <see cref="TraderDTO"/> trader entities.
    /// </summary>
    public class CompanyValidator : DTOValidatorBase<TraderDTO>
    {
        /// <summary>
        /// Applies validation against the Trader.
        /// </summary>
        /// <param name="objectToValidate">The <see cref="TraderDTO"/> detailing which properties to validate.</param>
        /// <returns>A boolean indicating success.</returns>
        protected override bool InternalValidate(TraderDTO objectToValidate)
        {
            bool Result = true;

            this.MessageParameters = new List<string>();

            // The explicit cast throws InvalidCastException if the DTO's SageObject holds
            // something other than a Sage trader.
            Sage.Accounting.TradeLedger.Trader trader = (Sage.Accounting.TradeLedger.Trader)objectToValidate.SageObject;

            // Both population steps run even if the first fails, and either one can make the
            // overall result false.
            if (!this.PopulateMainAddress(trader, objectToValidate))
                Result = false;

            if (!this.PopulateTraderAccount(trader, objectToValidate))
                Result = false;

            return Result;
        }

        private bool PopulateMainAddress(Sage.Accounting.TradeLedger.Trader trader
            , TraderDTO copyFrom)
        {
            // Example: Address1 "1 High St  " is stored as "1 High St"; a null Address1 leaves
            // AddressLine1 as it was.
            if (this.CanUpdateData(copyFrom.Address1))
            {
                trader.MainAddress.AddressLine1 = copyFrom.Address1.TrimEnd();
            }

            if (this.CanUpdateData(copyFrom.Address2))
            {
                trader.MainAddress.AddressLine2 = copyFrom.Address2.TrimEnd();
            }

            if (this.CanUpdateData(copyFrom.Address3))
            {
                trader.MainAddress.AddressLine3 = copyFrom.Address3.TrimEnd();
            }

            if (this.CanUpdateData(copyFrom.Address4))
            {
                trader.MainAddress.AddressLine4 = copyFrom.Address4.TrimEnd();
            }

            if (this.CanUpdateData(copyFrom.PostCode))
            {
                trader.MainAddress.PostCode = copyFrom.PostCode.TrimEnd();
            }

            if (this.CanUpdateData(copyFrom.TelephoneCountryCode))
            {
                trader.MainTelephoneCountryCode = copyFrom.TelephoneCountryCode.TrimEnd();
            }

            SystemSetting systemSetting = SystemSettingFactory.Factory.Fetch();

            // City and County are written only when the system setting enables segmented
            // addresses; otherwise the DTO's values for them are ignored.
            if (systemSetting.UseSegmentedAddress)
            {
                if (this.CanUpdateData(copyFrom.City))
                {
                    trader.MainAddress.City = copyFrom.City.TrimEnd();
                }

                // This is the same null test as CanUpdateData, written out directly: null skips,
                // and any other value, including empty, is trimmed and stored.
                if (copyFrom.County != null)
                {
                    trader.MainAddress.County = copyFrom.County.TrimEnd();
                }

                //
                // Country is set in CompanyCountryValidator to maintain previous functions that
                // looked up the country code from a passed string rather than an ID.
                //
            }

            if (this.CanUpdateData(copyFrom.TelephoneAreaCode))
            {
                trader.MainTelephoneAreaCode = copyFrom.TelephoneAreaCode.TrimEnd();
            }

            if (this.CanUpdateData(copyFrom.TelephoneNumber))
            {
                trader.MainTelephoneSubscriberNumber = copyFrom.TelephoneNumber.TrimEnd();
            }

            if (this.CanUpdateData(copyFrom.FaxCountryCode))
            {
                trader.MainFaxCountryCode = copyFrom.FaxCountryCode.TrimEnd();
            }

            if (this.CanUpdateData(copyFrom.FaxAreaCode))
            {
                trader.MainFaxAreaCode = copyFrom.FaxAreaCode.TrimEnd();
            }

            if (this.CanUpdateData(copyFrom.FaxNumber))
            {
                trader.MainFaxSubscriberNumber = copyFrom.FaxNumber.TrimEnd();
            }

            if (this.CanUpdateData(copyFrom.Website))
            {
                trader.MainWebSite = copyFrom.Website.TrimEnd();
            }

            return true;
        }

        /// <summary>
        /// Treats null as not supplied; empty and whitespace-only strings still count as updates
        /// and, after TrimEnd, clear the field.
        /// </summary>
        private bool CanUpdateData(string value)
        {
            return value != null;
        }

        private bool PopulateTraderAccount(Sage.Accounting.TradeLedger.Trader trader, TraderDTO traderDto)
        {
            //
            // The credit limit of the trader can be null, so this needs to be checked separately
            //
            if (traderDto.CreditLimit.HasValue)
            {
                // A missing credit limit leaves the trading account's limit as it was; a supplied
                // one, including zero, is cast to decimal and overwrites it.
                trader.TradingAccount.CreditLimit = (decimal)traderDto.CreditLimit.Value;
            }

            return true;
        }
    }
}
