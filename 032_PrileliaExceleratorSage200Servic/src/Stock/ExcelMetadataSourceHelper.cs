/*
 * Holds one field entry for building metadata: a position, a group heading and an expression that
 * selects a property of T.
 */
using System;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.Services.Stock
{
    public class ExcelMetadataSourceHelper<T>
    {
        public int Position { get; set; }

        public string GroupHeading { get; set; }

        public Expression<Func<T, object>> Expression { get; set; }
    }
}
