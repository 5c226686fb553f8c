/*
 * Builds the set of named data groups a stock download should request. Each Include method adds
 * one of the public string constants to the inherited Groups collection, so callers turn on extra
 * sections one call at a time before passing the options on. The constructor adds nothing, so a
 * fresh instance asks for no extra groups.
 */
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Stock Download options
    /// </summary>
    public class StockDownloadOptions : DownloadOptions
    {
        /// <summary>
        /// The string values, not the constant names, are what go into Groups, so code that reads
        /// Groups must compare against these strings; several names differ from their values, for
        /// example Nominals holds "StockNominals".
        /// </summary>
        public const string LocationsGroup = "Locations";
        public const string Nominals = "StockNominals";
        public const string Suppliers = "StockSuppliers";
        public const string Alternatives = "StockAlternatives";
        public const string Memos = "StockMemos";
        public const string SpareData = "SpareData";
        public const string AnalysisCodes = "AnalysisCodes";
        public const string BatchAndSerialNumber = "BatchAndSerialNumber";
        public const string Manufacturing = "Manufacturing";
        public const string Balance = "Balance";
        public const string SearchCategories = "SeachCategories";
        public const string Units = "Units";

        public StockDownloadOptions() 
        {
        }

        /// <summary>
        /// No method here removes a group, so a call cannot be undone on the same instance.
        /// </summary>
        public void IncludeLocationsGroup()
        {
            Groups.Add(LocationsGroup);
        }

        public void IncludeStockNominals()
        {
            Groups.Add(Nominals);
        }

        public void IncludeStockSuppliers()
        {
            Groups.Add(Suppliers);
        }

        public void IncludeStockAlternatives()
        {
            Groups.Add(Alternatives);
        }

        public void IncludeStockMemos()
        {
            Groups.Add(Memos);
        }

        public void IncludeStockSpareData()
        {
            Groups.Add(SpareData);
        }

        public void IncludeStockAnalysisCodes()
        {
            Groups.Add(AnalysisCodes);
        }

        public void IncludeStockBatchAndSerialNumberDetails()
        {
            Groups.Add(BatchAndSerialNumber);
        }

        public void IncludeStockManufacturing()
        {
            Groups.Add(Manufacturing);
        }

        public void IncludeStockBalance()
        {
            Groups.Add(Balance);
        }

        public void IncludeSearchCategories()
        {
            Groups.Add(SearchCategories);
        }

        public void IncludeUnits()
        {
            Groups.Add(Units);
        }
    }
}
