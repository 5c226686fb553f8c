/*
 * Shared base for data-access classes that read Sage persistent-object collections into row lists.
 * The constructor takes the version provider, event publisher and cache manager from an aggregate
 * and rejects nulls. Rows are built by a caller-supplied function: DefaultCreateResultSet by
 * default, with MappingFunction as the per-field hook. When a code list is given,
 * ProcessSelectedCodes and ProcessCollection place each row at the position of its key in that
 * list. ProcessLargeDataSet, and ProcessCollection without codes, keep query order. Each read loop
 * stops early on cancellation, and the browse readers report progress through their arguments.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac.Events;
using Prilelia.API.Common;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Server.Utility;
using Prilelia.Sage200.Types.DAO;
using log4net;
using Sage.Accounting.TaxModule;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.Common.Expressions;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Server.Core
{
    public abstract class SageDAOBase : ISageBaseDAO
    {
        private static readonly ILog logger = LogManager.GetLogger("Logger");

        protected readonly ICacheManager CacheManager;
        protected readonly Server.Types.Interfaces.ISageVersionProvider SageVersionProvider;
        protected readonly IEventPublisher EventPublisher;

        protected SageDAOBase(IDAOServiceAggregate daoServiceAggregate)
        {
            // nameof on a member access yields only the member name, so the exception names
            // "SageVersionProvider" and not the aggregate; the same holds for the two lines below.
            SageVersionProvider = daoServiceAggregate.SageVersionProvider ?? throw new ArgumentNullException(nameof(daoServiceAggregate.SageVersionProvider));
            EventPublisher = daoServiceAggregate.EventPublisher ?? throw new ArgumentNullException(nameof(daoServiceAggregate.EventPublisher));
            CacheManager = daoServiceAggregate.CacheManager ?? throw new ArgumentNullException(nameof(daoServiceAggregate.CacheManager));
        }

        protected void DebugLog(string msg)
        {
            logger?.Debug(msg);
        }

        protected List<object> ProcessSelectedCodes(BrowseGetDataArgs dataArgs, PersistentObjectCollection views,
            Func<object, List<string>, List<object>> createResultSetFunc,
            Func<List<object>, string> fieldToMatch, List<string> fieldsToReturn, string keyField)
        {
            return ProcessSelectedCodes((List<object>)dataArgs.GetTheseCodes, dataArgs, views, createResultSetFunc, fieldToMatch,
                fieldsToReturn, keyField);
        }

        /// <summary>
        /// Returns one slot per requested code, in the order the codes were given, filled from the
        /// rows the collection returns. Codes are queried in chunks of 2000 with an IN filter. For
        /// 4500 codes the chunks start at 0, 2000 and 4000, and a row matching position 5 of the
        /// third chunk lands in slot 4005. Slots whose code returned no row stay null.
        /// </summary>
        protected List<object> ProcessSelectedCodes(List<object> getTheseCodes, BrowseGetDataArgs dataArgs, PersistentObjectCollection views,
            Func<object, List<string>, List<object>> createResultSetFunc,
            Func<List<object>, string> fieldToMatch, List<string> fieldsToReturn, string keyField)
        {
            var data = new object[getTheseCodes.Count]; // uses filter for max 2000 cu's each time
            var count = 0;
            var chunckSize = 2000;
            // The baseIndex arithmetic relies on every chunk except the last holding exactly
            // chunckSize codes, in their original order.
            var codeChunks = getTheseCodes.Split(chunckSize);
            var i = 0;
            foreach (var codeChunk in codeChunks)
            {
                var baseIndex = i * chunckSize;
                var filter = InFilter.CreateNew(keyField, InOperator.EqualTo, codeChunk.ToArray());
                // Clearing first means each refresh runs only this chunk's filter and discards any
                // filters the caller had set on the query.
                views.Query.Filters.Clear();
                views.Query.Filters.Add(filter);
                views.Refresh();
                foreach (var view in views)
                {
                    if (!dataArgs.Token.IsCancellationRequested)
                    {
                        var r = createResultSetFunc.Invoke(view, fieldsToReturn);
                        var lookupResult = fieldToMatch.Invoke(r);
                        var foundIndex = 0;
                        var found = false;
                        // Keeps searching past each hit so that duplicated codes all receive the
                        // row. With chunk [A, B, A], a row keyed A fills slots 0 and 2.
                        while (foundIndex >= 0)
                        {
                            foundIndex = codeChunk.IndexOf(lookupResult, foundIndex);
                            if (foundIndex >= 0)
                            {
                                data[baseIndex + foundIndex] = r;
                                found = true;
                                foundIndex++;
                            }
                        }

                        // A row whose key matches no position in the chunk aborts the whole read.
                        if (!found)
                            throw new Exception("Browse sort mapping code to result failed!");

                        count++;
                        // Progress is reported every fifth row and once more at the end with the
                        // final count.
                        if (count % 5 == 0)
                        {
                            dataArgs.ProgressAction?.Invoke($"{count} records read");
                        }
                    }
                    else
                    {
                        // The break leaves only this chunk's row loop. Remaining chunks are still
                        // queried, and each stops at its first row.
                        dataArgs.WasCancelled = true;
                        break;
                    }
                }

                i++;
            }

            dataArgs.ProgressAction?.Invoke($"{count} records read");
            return data.ToList();
        }

        /// <summary>
        /// Reads rows in the collection's own order with no key matching; on cancellation the rows
        /// read so far are returned.
        /// </summary>
        protected List<object> ProcessLargeDataSet(BrowseGetDataArgs dataArgs, PersistentObjectCollection views,
            Func<object, List<string>, List<object>> createResultSetFunc, List<string> fieldsToReturn)
        {
            var outList = new List<object>();
            var count = 0;
            foreach (var view in views)
            {
                if (!dataArgs.Token.IsCancellationRequested)
                {
                    var r = createResultSetFunc.Invoke(view, fieldsToReturn);
                    outList.Add(r);
                    count++;
                    if (count % 5 == 0)
                    {
                        dataArgs.ProgressAction?.Invoke($"{count} records read");
                    }
                }
                else
                {
                    dataArgs.WasCancelled = true;
                    break;
                }
            }

            dataArgs.ProgressAction?.Invoke($"{count} records read");
            return outList;
        }

        protected List<object> ProcessCollection(TaskServiceArgs dataArgs, PersistentObjectCollection views,
            Func<object, List<string>, List<object>> CreateResultSetFunc,
            Func<List<object>, string> FieldToMatch, List<string> fieldsToReturn, List<object> codeList)
        {
            var outList = new List<object>();

            object[] results = null;
            // A null or empty code list means rows are returned in query order rather than placed
            // by key.
            var hasCodes = codeList != null && codeList.Count > 0;
            if (hasCodes)
                results = new object[codeList.Count];

            // The collection is disposed however the loop ends.
            using (views)
            foreach (View view in views)
            {
                if (dataArgs.Token.IsCancellationRequested)
                {
                    dataArgs.WasCancelled = true;
                    break;
                }

                var r = CreateResultSetFunc.Invoke(view, fieldsToReturn);
                
                if (hasCodes)
                { // not assuming data comes sorted by key fields 
                    var lookupResult = FieldToMatch.Invoke(r);
                    var foundIndex = 0;
                    var found = false;
                    while (foundIndex >= 0)
                    {
                        foundIndex = codeList.IndexOf(lookupResult, foundIndex);
                        if (foundIndex >= 0)
                        {
                            results[foundIndex] = r;
                            found = true;
                            foundIndex++;
                        }
                    }

                    // A row whose key is not among the codes aborts the read.
                    if (!found)
                        throw new Exception("Browse sort mapping code to result failed!");
                }
                else
                    outList.Add(r);
                // Each view is disposed once its row has been built.
                view.Dispose();
            }

            if (hasCodes)
                return results.ToList();

            return outList;
        }

        /// <summary>
        /// Throws unless a subclass overrides it.
        /// </summary>
        protected virtual object GetKey(object view)
        {
            throw new NotSupportedException();
        }

        protected List<object> DefaultCreateResultSet(object view, List<string> fields)
        {
            var metaDataObject = (MetaDataObject) view;
            // One slot beyond the requested fields is never assigned and stays null. For fields
            // ["Code", "Name"] the row is [code, name, null]. Requested fields missing from the
            // metadata also leave their slot null.
            var outList = new object[fields.Count + 1];

            foreach (Field fld in metaDataObject.Fields)
            {
                var index = fields.FindIndex(x => (x ?? "") == (fld.Name ?? ""));
                if (index >= 0)
                {
                    outList[index] = MappingFunction(fld, metaDataObject);
                }
            }

            // The view is disposed here, so callers must not read it after the row is built.
            metaDataObject.Dispose();
            return outList.ToList();
        }

        /// <summary>
        /// Override to change how a single field's value is converted; the default reads the
        /// field's value from the view.
        /// </summary>
        protected virtual object MappingFunction(Field fld, IMetaDataObject view)
        {
            return fld.GetValueFromField(view);
        }

        protected TaxCode GetTaxCodeByKey(DbKey dbKey, ICacheManager cacheManager)
        {
            bool found = false;
            // Tax codes are cached at company level under the key's string form. On a miss, that
            // string is parsed back to a long and fetched through the factory.
            var taxCode  =(TaxCode)CacheManager.GetCacheItem(CacheLevel.CompanyLevel, "GetTaxCodeByKey", dbKey.ToString(), x => TaxCodeFactory.Factory.Fetch((DbKey)long.Parse(x)),
                ref found);
            return taxCode;
        }
    }
}
