/*
 * Holds three validator groups and hands them out through the overridable group properties of
 * TraderValidatorGroup.
 */
using System;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Validation;

// ReSharper disable once CheckNamespace
namespace Prilelia.Sage200.Customers.Server.Validation
{
    public class CustomerValidatorGroup : TraderValidatorGroup
    {        
        private readonly DTOValidatorGroup _requiredValidatorGroup;
        private readonly DTOValidatorGroup _traderFinalValidatorGroup;
        private readonly DTOValidatorGroup _traderNotOnHoldGroup;

        /// <summary>
        /// Leaves all three fields null, so every group property returns null on an instance built
        /// this way.
        /// </summary>
        public CustomerValidatorGroup(){ }

        /// <summary>
        /// Each group is required; the first null argument throws ArgumentNullException and no
        /// instance is created.
        /// </summary>
        public CustomerValidatorGroup(DTOValidatorGroup requiredValidatorGroup,
            DTOValidatorGroup traderFinalValidatorGroup, DTOValidatorGroup traderNotOnHoldGroup)
        {
            _requiredValidatorGroup = requiredValidatorGroup ?? throw new ArgumentNullException("requiredValidatorGroup");
            _traderFinalValidatorGroup = traderFinalValidatorGroup ?? throw new ArgumentNullException("traderFinalValidatorGroup");
            _traderNotOnHoldGroup = traderNotOnHoldGroup ?? throw new ArgumentNullException("traderNotOnHoldGroup");
        }
        /// <summary>
        /// The three properties return the groups given to the constructor, in the same order as
        /// its parameters.
        /// </summary>
        public override IDTOValidator RequiredValidatorGroup => _requiredValidatorGroup;

        public override IDTOValidator TraderFinalValidatorGroup => _traderFinalValidatorGroup;

        public override IDTOValidator TraderNotOnHoldGroup => _traderNotOnHoldGroup;
    }
}
