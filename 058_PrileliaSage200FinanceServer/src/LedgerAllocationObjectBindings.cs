/*
 * Autofac module that registers MessageSource as IMessageSource, with its Resources property set
 * to a list holding LedgerAllocationMessageMapUK.
 */
using Autofac;
using Prilelia.API.Common;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using System;
using System.Collections.Generic;

namespace Prilelia.Sage200.Finance.Server
{
    public class LedgerAllocationObjectBindings : Autofac.Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterType<MessageSource>().As<IMessageSource>().WithProperty("Resources", new List<Type>() { typeof(LedgerAllocationMessageMapUK) });
        }
    }
}
