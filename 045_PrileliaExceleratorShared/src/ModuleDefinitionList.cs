using System.Collections.Generic;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// The module definitions read with one definition file pattern, in display order.
    /// </summary>
    public class ModuleDefinitionList : List<ExceleratorModuleDef>
    {
        public string DefinitionFileFormat { get; set; }
    }
}
