/*
 * A metadata-driven tax code browse with asynchronous data. Available fields come from the
 * TaxCodeDTO type and rows from the browse services server with the fixed filter; both run through
 * Task.Run. Code and Name are required, and the default columns are ordered Code, Name, Rate.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Types.Browse;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class TaxCodesBrowseBaseNew : BrowseServiceBase
    {
        protected readonly TaxCodeFilter _taxCodeFilter;


        public TaxCodesBrowseBaseNew(IBrowseServiceParams aggregate, string settingsFileName, TaxCodeFilter taxCodeFilter)
            : base(aggregate, settingsFileName)
        {
            // Checked after the base constructor has already used aggregate.
            API.Types.Ensure.IsNotNull(nameof(aggregate), aggregate);

            _taxCodeFilter = taxCodeFilter;

            // Default caption; subclasses overwrite it after this constructor returns.
            base.Caption = "Tax Codes";
        }

        protected override Task<List<DTO.Base.MetaData.BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            // The field list depends only on TaxCodeDTO, so serviceArgs is not used.
            return Task.Run(InternalGetAvailableFieldsDTO<TaxCodeDTO>);
        }

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData
        {
            get
            {
                // The request arguments are ignored; every call fetches the full list for
                // _taxCodeFilter on the thread pool and boxes each DTO as object for the base.
                return (_) =>
                {
                     return Task.Run(() =>
                    {
                        return BrowseServicesServer.GetTaxCodes(_taxCodeFilter).ToList().Select(x => (object)x).ToList();
                    });
                };
            }
        }

        /// <summary>
        /// A new list on each read, so callers can change it without affecting later reads.
        /// </summary>
        protected override List<string> MandatoryFields => new List<string>() { "Code", "Name" };

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<DTO.Base.MetaData.BrowseMetadata> fields)
        {
            Dictionary<string, int> prefOrder = new Dictionary<string, int>
            {
                {"Code",1},
                {"Name",2},
                {"Rate",3}
            };

            // Ranks give the default column order: Code first, then Name, then Rate.
            return SetDefaultFieldsToList(fields, prefOrder);
        }
    }
}
