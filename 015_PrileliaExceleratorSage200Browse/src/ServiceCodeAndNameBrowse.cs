/*
 * Abstract code-and-name browse whose rows come from an injected parameterless service delegate.
 * The rows are fetched on a thread-pool task and boxed to objects for the base browse.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public abstract class ServiceCodeAndNameBrowse : NewCodeAndNameItemsBrowse
    {
        protected readonly Func<List<CodeAndNameDTO>> _codeAndNameService;

        public ServiceCodeAndNameBrowse(Func<List<CodeAndNameDTO>> codeAndNameService, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName) : base(browseExceleratorBaseParams, settingsFileName)
        {
            // A missing service fails here instead of when data is first requested.
            _codeAndNameService = codeAndNameService ?? throw new ArgumentNullException(nameof(codeAndNameService));
        }

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData
        {
            get
            {
                return (BrowseGetDataArgs getDataArgs) => Task.Run(() =>
                {
                    // getDataArgs is ignored, so any filters or field lists it carries don't
                    // narrow the service call.
                    return _codeAndNameService.Invoke().Select(x => (object)x).ToList();
                });
            }
        }
    }
}
