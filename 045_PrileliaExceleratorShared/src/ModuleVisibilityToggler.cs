namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// Shows or hides modules' ribbon groups and menus; CanToggle tells whether the user may.
    /// </summary>
    public class ModuleVisibilityToggler
    {
        private readonly ModuleDefinitionList _moduleDefinitionList;

        public ModuleVisibilityToggler(ModuleDefinitionList moduleDefinitionList)
        {
            _moduleDefinitionList = moduleDefinitionList;
        }

        public bool CanToggle { get; set; } = true;

    }
}
