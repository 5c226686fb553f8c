/*
 * Supplies the trader option definitions by returning the base class's list unchanged, so trader
 * options match MasterOptionsServiceBase unless a subclass overrides again.
 */
namespace Prilelia.Excelerator.Sage200.Finance
{
    using Prilelia.Excelerator.Types.Configuration;

    /// <summary>
    /// Trader Options Service.
    /// </summary>
    /// <seealso cref="Prilelia.Excelerator.Sage200.Finance.MasterOptionsServiceBase" />
    public abstract class TraderOptionsService : MasterOptionsServiceBase
    {
        protected override OptionDefinitionList OptionDefinitions()
        {
            var optionDefinitions = base.OptionDefinitions();

            return optionDefinitions;
        }
    }
}
