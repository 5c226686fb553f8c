using Autofac;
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
    }
}
