/*
 * Gives each company name its own BasicCacheProvider, created on first access through the indexer.
 * Clear empties a company's cache but keeps the instance, while Remove drops it so the next
 * indexer access creates a fresh, empty cache.
 */
using System.Collections.Generic;

namespace Prilelia.Excelerator.Cache
{
    public class BasicCompanyCacheProvider : ICompanyCacheProvider  
    {
        public ICacheProvider this[string company]
        {
            get
            {
                // Reading the indexer for an unknown company adds an empty cache, so it never
                // returns null.
                if (!_companyDictionary.ContainsKey(company))
                {
                    _companyDictionary.Add(company, new BasicCacheProvider());
                }
                return _companyDictionary[company];
            }
        }

        private Dictionary<string, ICacheProvider> _companyDictionary = new Dictionary<string, ICacheProvider>();


        public void Clear(string company)
        {
            if (_companyDictionary.ContainsKey(company))
            {
                _companyDictionary[company].Clear();
            }
        }

        public void Remove(string company)
        {
            if (_companyDictionary.ContainsKey(company))
            {
                _companyDictionary.Remove(company);
            }
        }
    }
}
