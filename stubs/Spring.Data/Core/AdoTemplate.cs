// Stand-in for Spring.NET (Spring.Data): Spring.Data.Core.AdoTemplate, the template that fills
// DataSets and DataTables (reached as the generic template's ClassicAdoTemplate).
using System.Data;
using Spring.Data.Common;

namespace Spring.Data.Core
{
    public partial class AdoTemplate
    {
        private readonly Spring.Data.Generic.AdoTemplate _template;

        public AdoTemplate(IDbProvider provider) : this(new Spring.Data.Generic.AdoTemplate(provider)) { }

        /// <summary>
        /// Keeps no settings of its own and uses the generic template's; in Spring.NET it is the
        /// other way round: the generic AdoTemplate wraps a classic one that has its own settings.
        /// </summary>
        internal AdoTemplate(Spring.Data.Generic.AdoTemplate template) { _template = template; }

        public IDbProvider DbProvider => _template.DbProvider;

        public DataSet DataSetCreate(CommandType commandType, string sql) => DataSetCreateWithParams(commandType, sql, null);

        public DataSet DataSetCreate(CommandType commandType, string sql, IDbParameters parameters) => DataSetCreateWithParams(commandType, sql, parameters);

        public DataSet DataSetCreateWithParams(CommandType commandType, string sql, IDbParameters parameters)
        {
            var dataSet = new DataSet();
            _template.Execute(commandType, sql, parameters, "DataSetFill", command =>
            {
                IDbDataAdapter adapter = _template.RequiredProvider.CreateDataAdapter();
                adapter.SelectCommand = command;
                return adapter.Fill(dataSet);
            });
            return dataSet;
        }

        public DataTable DataTableCreate(CommandType commandType, string sql) => DataTableCreateWithParams(commandType, sql, null);

        public DataTable DataTableCreateWithParams(CommandType commandType, string sql, IDbParameters parameters)
        {
            DataSet dataSet = DataSetCreateWithParams(commandType, sql, parameters);
            return dataSet.Tables.Count > 0 ? dataSet.Tables[0] : new DataTable();
        }
    }
}
