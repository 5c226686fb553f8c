/*
 * Cache whose every operation goes to the store for the current company, named by
 * CompanyNameProvider at call time. The same key can hold a separate value for each company, and
 * Clear empties only the current company's entries.
 */
using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Cache;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Standard
{
	public class ThisCompanyCacheProvider : IThisCompanyCacheProvider, ICacheProvider
	{
		private BasicCompanyCacheProvider _companyCacheProvider;

		/// <summary>
		/// Each instance adds its store to this list, so all company stores created in the process
		/// stay reachable from one static list.
		/// </summary>
		public static List<BasicCompanyCacheProvider> CompanyCacheProviders = new List<BasicCompanyCacheProvider>();

		public ICompanyNameProvider CompanyNameProvider { get; set; }

		public ThisCompanyCacheProvider()
		{
			_companyCacheProvider = new BasicCompanyCacheProvider();
			CompanyCacheProviders.Add(_companyCacheProvider);
		}

		public void Add(string key, object item)
		{
			_companyCacheProvider[CompanyNameProvider.GetCurrentCompanyName()].Add(key, item);
		}

		public bool Contains(string key)
		{
			return _companyCacheProvider[CompanyNameProvider.GetCurrentCompanyName()].Contains(key);
		}

		public object GetIfExists(string key)
		{
			return _companyCacheProvider[CompanyNameProvider.GetCurrentCompanyName()].GetIfExists(key);
		}

		public void Clear()
		{
			_companyCacheProvider[CompanyNameProvider.GetCurrentCompanyName()].Clear();
		}

		public T Fetch<T>(string key, Func<T> retrieveData)
		{
			return _companyCacheProvider[CompanyNameProvider.GetCurrentCompanyName()].Fetch(key, retrieveData);
		}
	}
}
