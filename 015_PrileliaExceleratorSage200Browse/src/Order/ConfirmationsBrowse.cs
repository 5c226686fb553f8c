/*
 * Code-and-name browse of confirmation types, shown under the caption "Confirmation Types". Its
 * list comes from a caller-supplied delegate, which is invoked afresh on every GetData call.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using System;
using System.Collections.Generic;
using System.Windows;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    public class ConfirmationsBrowse : CodeAndNameItemsBrowseNew
    {
        private readonly Func<List<CodeAndNameDTO>> _getConfirmationsFunc;

        public ConfirmationsBrowse(Func<List<CodeAndNameDTO>> getConfirmationsFunc, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(browseExceleratorBaseParams)
        {
            // A null delegate fails at construction instead of when data is first requested.
            _getConfirmationsFunc = getConfirmationsFunc ?? throw new ArgumentNullException("getConfirmationsFunc");
        }

        protected override string FormCaption => "Confirmation Types";

        protected override IList<CodeAndNameDTO> GetData()
        {
            return _getConfirmationsFunc.Invoke();
        }
    }
}
