/*
 * Converts between short fulfilment-method text and SOPOrderFulfilmentMethodEnum values in both
 * directions by adding or removing the "EnumFulfilment" prefix on enum member names. Unmatched
 * text and a null enum both convert to null.
 */
#region Prilelia Namespaces

using Prilelia.API.Common;
using Prilelia.API.Types.Exceptions;

#endregion Prilelia Namespaces

#region System Namespaces

using System;


#endregion System Namespaces

#region Sage Namespaces

using Sage.Accounting.Commercials;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions.Commercials;
using Sage.Accounting.Exceptions.Common;
using Sage.Accounting.Exceptions.Financials;
using Sage.Accounting.Financials;
using Sage.Accounting.Nominal;
using Sage.Accounting.Stock;
#endregion Sage Namespaces

namespace Prilelia.Sage200.Finance.Server.SOP {
    public class ConvertFulfilmentEnum : IValueConverter<string, SOPOrderFulfilmentMethodEnum?>{
        public SOPOrderFulfilmentMethodEnum? Convert(string obj) {
            SOPOrderFulfilmentMethodEnum result;
            // Case is ignored, so input "x" matches a member named "EnumFulfilmentX" if the enum
            // has one; any other text yields null rather than an exception.
            if(!Enum.TryParse<SOPOrderFulfilmentMethodEnum>("EnumFulfilment" + obj, true,out result)) {
                return null;
            } else {
                return result;
            }
        }

        public string Convert(SOPOrderFulfilmentMethodEnum? obj) {
            if(!obj.HasValue) {
                return null;
            }
            // The member name without its prefix is the text that Convert(string) maps back to
            // this same value.
            return Enum.GetName(typeof(SOPOrderFulfilmentMethodEnum), obj).Replace("EnumFulfilment", string.Empty);
        }
    }
}
