/*
 * Declares how callers get module objects: from a definition, from a ribbon control's id as
 * ModuleRibbonLoader passes it, or from a module's index, with events that hand out the factory
 * and each object made.
 */
using Prilelia.Excelerator.Core;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// Creates the modules' Excelerator objects from their definitions, once each.
    /// </summary>
    public interface IAssemblyLoader
    {
        delegate void BeforeCreateFactoryEventHandler(IExceleratorFactory factory);
        delegate void AfterCreateObjectEventHandler(ExceleratorBase exceleratorBase);

        event BeforeCreateFactoryEventHandler BeforeCreateFactory;
        event AfterCreateObjectEventHandler AfterCreateObject;

        ExceleratorBase CreateObjectLogException(ExceleratorModuleDef exModuleDef, bool displayException = true);
        ExceleratorBase CreateObject(string idString);
        ExceleratorBase CreateObject(int group);
        ExceleratorBase GetExceleratorBase(int group);
    }
}
