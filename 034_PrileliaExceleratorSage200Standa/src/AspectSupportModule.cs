/*
 * Lists, for the base module, which interceptor types go with two service interfaces: the Sage 200
 * business API and the browse server services. Calls on either are paired with company-keyed
 * result caching and the standard API interceptor.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.Standard.Core;
using Prilelia.Ric.CastleInterception;
using System;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Standard
{
    public class AspectSupportModule : AspectSupportModuleBase
    {
        /// <summary>
        /// Built anew on each read; both interfaces get the same two interceptors, listed in the
        /// same order.
        /// </summary>
        protected override Dictionary<Type, List<Type>> Aspects => new Dictionary<Type, List<Type>>()
        {
            {
                typeof(IS200BusinessAPI), new List<Type>()
                {
                    typeof(CacheResultByCompanyInterceptorCastleWindsor),
                    typeof(StandardSage200APIInterceptorCastleWindsor)
                }
            },
            {
                typeof(IBrowseServerServices), new List<Type>()
                {
                    typeof(CacheResultByCompanyInterceptorCastleWindsor),
                    typeof(StandardSage200APIInterceptorCastleWindsor)
                }
            }
        };
    }
}
