/*
 * Abstract base for the standard Sage 200 factory. It adds nothing to ExceleratorFactoryBase
 * except an empty BeforeCreateContext override, so at this level no step runs before the context
 * is created.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Standard.Core;
using Prilelia.Excelerator.Sage200.Standard.CRM;
using Prilelia.Excelerator.Sage200.Standard.My;
using Prilelia.Excelerator.Sage200.Standard.UserControls;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI;
using Prilelia.Licence;
using Prilelia.DTO.Base;

namespace Prilelia.Excelerator.Sage200.Standard
{
    public abstract class ExceleratorFactory : ExceleratorFactoryBase
    {
        protected override void BeforeCreateContext()
        {
        }
    }
}
