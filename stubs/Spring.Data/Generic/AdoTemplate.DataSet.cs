// Stand-in for Spring.NET (Spring.Data): the DataSet queries that the generic AdoTemplate offers
// as well, run through its ClassicAdoTemplate.
using System.Data;
using Spring.Data.Common;

namespace Spring.Data.Generic
{
    public partial class AdoTemplate
    {
        public DataSet DataSetCreateWithParams(CommandType commandType, string sql, IDbParameters parameters)
            => ClassicAdoTemplate.DataSetCreateWithParams(commandType, sql, parameters);
    }
}
