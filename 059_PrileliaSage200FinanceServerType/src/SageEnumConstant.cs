using System;

namespace Prilelia.Sage200.Finance.Server.Types
{
    public class SageEnumConstant
    {
        /// <summary>
        /// Values match their names. As consts they compile into callers, so a change needs
        /// dependent assemblies rebuilt.
        /// </summary>
        public const string TradingAccountType = "TradingAccountType";  // Sage 200 Trading Account Type Enumeration
        public const string PaymentDueFrom = "PaymentDueFrom";          // Sage 200 Default Payment Due From Field Name.
        public const string StatementLayout = "StatementLayout";        // Sage 200 Default Statement Layout Field Name.
    }
}
