/*
 * Shows load information for the module list through the base view, and adds no extra text for any
 * module.
 */
using Prilelia.Excelerator.Shared;
using Prilelia.Excelerator.Shared.UserControls;

namespace Prilelia.Excelerator.Sage200.Shared
{
    public class Sage200LoadInformation : LoadInformation
    {
       
        public Sage200LoadInformation(ModuleDefinitionList moduleDefinitionList) : base(moduleDefinitionList){}

        protected override string ExtraModuleInformation(string moduleName)
        {
            return "";
        }
    }
}
