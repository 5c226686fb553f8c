/*
 * Base print item for master records that marks its output as a report and takes each record's
 * Code as the primary range.
 */
using System;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Server.Types;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.Finance
{

    public abstract class MasterItemPrint<TDTO> : DocumentLayoutItemPrint<TDTO> where TDTO : MasterDTO
    {

        protected MasterItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams)
            : base(layoutItemPrintParams) { }

        protected override bool IsReport
        {
            get { return true; }
        }

        /// <summary>
        /// The print selection keys each master record by its Code column.
        /// </summary>
        protected override Expression<Func<TDTO, object>> PrimaryRange
        {
            get
            {
                return x => x.Code;
            }
        }

    }
}
