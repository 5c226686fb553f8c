/*
 * Registers the active-workbook implementation with Autofac as one shared ISpreadsheetIO for the
 * whole container.
 */
using Autofac;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Excel
{
    public class ObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterType<CurrentExcelSpreadsheetIO>().As<ISpreadsheetIO>().SingleInstance();
        }
    }
}
