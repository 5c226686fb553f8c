/*
 * Extends the shared assembly loader so that, once a module instance exists, a business API that
 * implements IPluginMapper is given that module's name.
 */
using Autofac.Events;
using Prilelia.Excelerator.Shared;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Shared
{
	public class Sage200AssemblyLoader : AssemblyLoader
	{
		/// <summary>
		/// The component context is cast to ILifetimeScope, so it must really be a lifetime scope.
		/// </summary>
		public Sage200AssemblyLoader(IAssemblyDefinitionsDAO assemblyDefinitionsDao, Autofac.IComponentContext excelAutofacScope, IEventPublisher eventPublisher) : base(assemblyDefinitionsDao, (Autofac.ILifetimeScope)excelAutofacScope, eventPublisher)
		{
		}

		protected override void AfterInstanceCreated(ExceleratorModuleDef exModuleDef)
		{
			base.AfterInstanceCreated(exModuleDef);
			var sage200PluginMapper = exModuleDef.ExObject.BusinessAPI as IPluginMapper;
			// Business APIs that don't implement IPluginMapper are left unchanged.
			if (!ReferenceEquals(sage200PluginMapper, null)) sage200PluginMapper.ModuleName = exModuleDef.ModuleName;
		}
	}
}
