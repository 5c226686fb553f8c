using Autofac;
using Autofac.Core;
using Autofac.Core.Registration;
using Autofac.Core.Resolving.Pipeline;
using Prilelia.Excelerator.Excel;

namespace Prilelia.Excelerator.Sage200.Standard
{
    /// <summary>
    /// Client-side modules that every area module loads, so the spreadsheet services are set up the
    /// same way in each area.
    /// </summary>
    public class StandardClientObjectBindings : Module
    {
        

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new ObjectBindings());
            // The false argument is passed unchanged on every load, so all areas share this
            // setting.
            builder.RegisterModule(new StandardExceleratorObjectBindings(false));
        }

        /// <summary>
        /// The module's business API is called by this add-in, an Excelerator: it checks the
        /// Standard (STPR) product codes. Set as the API is created, before its licence service.
        /// </summary>
        protected override void AttachToComponentRegistration(IComponentRegistryBuilder componentRegistry, IComponentRegistration registration)
        {
            registration.PipelineBuilding += (sender, pipeline) => pipeline.Use(PipelinePhase.Activation, MiddlewareInsertionMode.EndOfPhase, (context, next) =>
            {
                next(context);
                if (context.Instance is Prilelia.API.Common.BusinessAPI businessAPI)
                {
                    businessAPI.IsExcelerator = true;
                }
            });
        }
    }
}
