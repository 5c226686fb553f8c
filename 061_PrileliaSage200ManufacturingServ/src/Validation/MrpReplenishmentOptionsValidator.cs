/*
 * Applies the replenishment rule, horizon days and multiple quantity from the manufacturing DTO to
 * the MseStockItem, marking the DTO dirty on each real change. The rule text must exactly name a
 * MrpReplenishmentRulesType member. A non-zero multiple is accepted only when the item's rule,
 * including any rule change made earlier in the same call, is MultipleOfGivenQty. Failures add
 * messages and give false without stopping the later checks.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Manufacturing.Server.Support;
using Sage.Accounting.Stock;
using Sage.Manufacturing.BusinessObjects;
using Sage.Manufacturing.BusinessObjects.Stock;
using System.Linq;

namespace Prilelia.Sage200.Manufacturing.Server.Validation 
{
    /// <summary>
    /// Validates replenishment options
    /// </summary>
    public class MrpReplenishmentOptionsValidator : StockManufacturingBaseValidator
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="manufacturingModuleCheck"></param>
        public MrpReplenishmentOptionsValidator(IManufacturingModuleCheck manufacturingModuleCheck)
            : base(manufacturingModuleCheck)
        {
        }

        /// <summary>
        /// Validates the manufacturing details.
        /// </summary>
        /// <param name="stockItem">The main stock item.</param>
        /// <param name="manufacturingDto">The manufacturing dto.</param>
        /// <param name="mseStockItem">The mfg stock item.</param>
        /// <returns></returns>
        protected override bool ValidateManufacturingDetails(StockItem stockItem, ManufacturingDTO manufacturingDto, MseStockItem mseStockItem)
        {
            // Stays true unless a check below fails, so several messages can be reported in one
            // pass.
            var replenishmentOptionsValidationOK = true;

            if (string.IsNullOrWhiteSpace(manufacturingDto.MrpReplenishmentRulesType) == false)
            {
                // Checking the name first means Enum.Parse below is only given a known member
                // name.
                if (!IsValidRuleType(manufacturingDto.MrpReplenishmentRulesType))
                {
                    AddMessage("InvalidReplenishmentRule");
                    replenishmentOptionsValidationOK = false;
                }
                else
                {
                    var rule = (MrpReplenishmentRulesType)System.Enum.Parse(typeof(MrpReplenishmentRulesType), manufacturingDto.MrpReplenishmentRulesType);
                    if (rule != mseStockItem.MrpReplenishmentRulesType)
                    {
                        mseStockItem.MrpReplenishmentRulesType = rule;
                        manufacturingDto.IsDirty = true;
                    }
                }
            }

            // A null horizon leaves the stored one in place.
            if (manufacturingDto.ReplenishmentHorizonDays != null)
            {
                if (mseStockItem.ReplenishmentHorizonDays != manufacturingDto.ReplenishmentHorizonDays.Value)
                {
                    // Cast to short for the assignment to the MseStockItem field.
                    mseStockItem.ReplenishmentHorizonDays = (short)manufacturingDto.ReplenishmentHorizonDays.Value;
                    manufacturingDto.IsDirty = true;
                }
            }

            if (manufacturingDto.MrpReplenishmentMultipleValue != null)
            {
                // A zero multiple is ignored entirely, so it never resets a stored multiple.
                if (manufacturingDto.MrpReplenishmentMultipleValue.Value != 0)
                {
                    // This reads the rule already updated above. For example, sending
                    // MultipleOfGivenQty with 12 passes, while 12 alone on an item with another
                    // rule fails.
                    if (mseStockItem.MrpReplenishmentRulesType != MrpReplenishmentRulesType.MultipleOfGivenQty)
                    {
                        AddMessage("CannotUseMultipleOfGivenQty");
                        replenishmentOptionsValidationOK = false;
                    }
                    if (manufacturingDto.MrpReplenishmentMultipleValue.Value != mseStockItem.MrpReplenishmentMultipleValue)
                    {
                        mseStockItem.MrpReplenishmentMultipleValue = manufacturingDto.MrpReplenishmentMultipleValue.Value;
                        manufacturingDto.IsDirty = true;
                    }
                }
            }
            // False if either the rule name or the multiple check failed.
            return replenishmentOptionsValidationOK;
        }

        private bool IsValidRuleType(string rule)
        {
            // This is an exact, case-sensitive name match, so a numeric string or a differently
            // cased name is rejected.
            return System.Enum.GetNames(typeof(MrpReplenishmentRulesType)).Contains(rule);
        }
    }
}
