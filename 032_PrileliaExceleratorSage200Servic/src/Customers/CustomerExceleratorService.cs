using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Services.Trader;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;

namespace Prilelia.Excelerator.Sage200.Services.Customers
{
	/// <summary>
	/// Service to load spreadsheet to and not back
	/// </summary>
	public class CustomerExceleratorService : TraderExceleratorService <CustomerBaseDTO, CustomerDTO>
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="servicesBaseParams"></param>
		public CustomerExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams) { }
	}
}
