using System.Collections.Generic;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// The order in which the user wants the modules shown, kept between sessions.
    /// </summary>
    public interface IModuleOrderProvider
    {
        /// <summary>
        /// Brings the saved order up to date with the modules found: new ones are added at the
        /// end, ones no longer found are dropped.
        /// </summary>
        void MergeList(ModuleDefinitionList moduleDefinitionList);

        IList<ModuleOrderDTO> GetModulesOrder();

        void Save(List<ModuleOrderDTO> moduleOrders);
    }
}
