/*
 * Rejects a trader that sets a country code, city or county when the Sage system settings do not
 * enable segmented addresses. The settings are fetched only when one of those fields is present. A
 * country code counts when it is non-empty, but city and county need non-whitespace text.
 */
using System;
using System.Linq.Expressions;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.SystemManager;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
    public class SegmentedAddressValidator : DTOValidatorBase<TraderDTO>
    {
        protected override bool InternalValidate(TraderDTO traderDTO)
        {
            if ((!String.IsNullOrEmpty(traderDTO.CompanyCountryCode)) || (!string.IsNullOrWhiteSpace(traderDTO.City)) || (!string.IsNullOrWhiteSpace(traderDTO.County)))
            {
                SystemSetting settingFactory = SystemSettingFactory.Factory.Fetch();
                {
                    if (!settingFactory.UseSegmentedAddress)
                    {                        
                        // The message is not bound to any property of the DTO.
                        AddMessage("CannotUseSegmentedAddress", (Expression<Func<TraderDTO, object>>)null);
                        return false;
                    }
                   
                }
            }
            return true;
        }
    }
}
