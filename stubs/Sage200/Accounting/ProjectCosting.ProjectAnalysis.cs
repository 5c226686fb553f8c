// Stand-in for the Sage 200 SDK (not the real SDK): additions to Sage.Accounting.ProjectCosting for
// the SL and PL invoices server parts.
namespace Sage.Accounting.ProjectCosting.Integration
{
    public partial class PCProjectAnalysisItems
    {
        /// <summary>The tax code a new line starts with: the default of the account of the
        /// document analysed.</summary>
        internal TaxModule.TaxCode DefaultTaxCode;
    }

    /// <summary>A project analysis line is released with its document.</summary>
    public partial class PCProjectAnalysisItem : System.IDisposable
    {
        public void Dispose()
        {
        }
    }

    /// <summary>A document's project analysis is released with the document.</summary>
    public partial class PCProjectTradingAnalysisCoordinator : System.IDisposable
    {
        public void Dispose()
        {
        }
    }
}
