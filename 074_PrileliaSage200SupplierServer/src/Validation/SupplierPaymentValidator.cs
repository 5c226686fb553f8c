/*
 * Extends the shared payment validation with two supplier steps, setting the payment group and the
 * factor house from the DTO. The base check runs first, then both steps run, and each failure adds
 * its own message.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.PurchaseLedger;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Supplier.Server.Validation
{
	public class SupplierPaymentValidator : PaymentValidator
	{
		protected override bool InternalValidate(TraderDTO objectToValidate)
		{
			var valid = base.InternalValidate(objectToValidate);

			var supplier = (Sage.Accounting.PurchaseLedger.Supplier)objectToValidate.SageObject;

			// The call comes before && valid, so it runs even when an earlier check failed.
			valid = SetPaymentGroup(supplier, (SupplierDTO)objectToValidate) && valid;

			valid = SetFactorHouse(supplier, (SupplierDTO)objectToValidate) && valid;
			
			return valid;
		}
		private bool SetPaymentGroup(Sage.Accounting.PurchaseLedger.Supplier supplier, SupplierDTO dto)
		{
			var valid = true;

			// A null PaymentGroup leaves the group unchanged, and an equal code skips the lookup.
			if (dto.PaymentGroup != null)
			{
				if (dto.PaymentGroup != supplier.SupplierPaymentGroup.PaymentGroup.Code)
				{
					var paymentGroups = PaymentGroupsFactory.Factory.CreateNew();
					paymentGroups.Query.Filters.Add(new Filter("Code", dto.PaymentGroup));
					paymentGroups.Find();

					// An unknown code adds a message and returns at once, which skips the
					// electronic-payment checks below.
					if (paymentGroups.First == null)
					{
						AddMessage("InvalidPaymentGroup", dto.PaymentGroup.Value.ToString());
						return false;
					}
					supplier.SupplierPaymentGroup.PaymentGroup = paymentGroups.First;
					dto.PaymentGroupDescription = paymentGroups.First.Description;
				}
			}

			// An electronic payment group needs both a sort code and an account number among the
			// bank values currently on the supplier.
			if (supplier.SupplierPaymentGroup.IsElectronicPaymentGroup && 
				string.IsNullOrWhiteSpace(supplier.PrimaryBank.BankSortCode))
			{
				AddMessage("SortCodeRequiredForElectronicPayment", dto.Code);
				valid = false;
			}
			if (supplier.SupplierPaymentGroup.IsElectronicPaymentGroup && 
				string.IsNullOrWhiteSpace(supplier.PrimaryBank.BankAccountReference))
			{
				AddMessage("AccountNumberRequiredForElectronicPayment", dto.Code);
				valid = false;
			}
			return valid;

		}

		/// <summary>
		/// A null name leaves the factor house alone, and a name equal to the current one after
		/// trimming is no change. An empty name replaces it with a new blank factor house. Any
		/// other name must exactly match an existing factor house, or a message is added.
		/// </summary>
		private bool SetFactorHouse(Sage.Accounting.PurchaseLedger.Supplier supplier, SupplierDTO dto)
		{
			if (dto.FactorHouseName == null)
			{
				return true;
			}
			if ((dto.FactorHouseName.Trim() ?? "") == (supplier.FactorHouse.Name ?? ""))
			{
				return true;
			}
			if (string.IsNullOrEmpty(dto.FactorHouseName))
			{
				supplier.FactorHouse = FactorHouseFactory.Factory.CreateNew();
				return true;
			}

			var factorHouses = FactorHousesFactory.Factory.CreateNew();
			factorHouses.Query.Filters.Add(new Filter("Name", dto.FactorHouseName));
			if (factorHouses.First == null)
			{
				AddMessage("InvalidFactorHouse", dto.FactorHouseName);
				return false;
			}
			supplier.FactorHouse = factorHouses.First;
			return true;
		}
	}
}
