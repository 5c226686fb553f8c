/*
 * Abstract base for customer and supplier validators. It resolves or creates the Sage Trader
 * behind a TraderDTO, checks permissions and required fields, and copies the name, on-hold,
 * status, reference and short name onto it. The order is: an optional external-id lookup, which
 * may fill in or contradict AccountReference; GetTrader, which finds the trader by reference or
 * creates one and sets dto.IsNew; then permission and auto-numbering checks; then field copying.
 * SageObject is set to the trader, which the other trader validators shown read. Subclasses supply
 * FindTrader and CreateNewTrader and may override the external-id hooks and OverwriteAllowed.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;
using System;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
	/// <summary>
	/// Validates required fields for Company
	/// </summary>
	public abstract class RequiredValidator<T> : DTOValidatorBase<T> where T : TraderDTO
	{
		/// <summary>
		/// Answers whether the user may add accounts, amend them and amend their status.
		/// </summary>
		private readonly ITraderModuleAccessCheck _traderModuleAccessCheck;
		private readonly ISageVersionProvider _sageVersionProvider;

		/// <summary>
		/// Empty by default; a subclass changes it only by overriding the getter.
		/// </summary>
		protected virtual string ExternalIdKey { get; private set; } = string.Empty;

		/// <summary>
		/// Holds the external-id lookup of the current validation and is overwritten on each call.
		/// </summary>
		protected ExternalIdResult<Sage.Accounting.TradeLedger.Trader> _externalIdResult;

		/// <summary>
		/// A null traderModuleAccessCheck throws ArgumentNullException and a null
		/// sageVersionProvider throws ArgumentException.
		/// </summary>
		protected RequiredValidator(ISageVersionProvider sageVersionProvider, ITraderModuleAccessCheck traderModuleAccessCheck, ICurrencySDAO CurrencySDAO)
		{
			if (traderModuleAccessCheck == null)
			{
				throw new ArgumentNullException(nameof(traderModuleAccessCheck));
			}
			_traderModuleAccessCheck = traderModuleAccessCheck ?? throw new ArgumentException(nameof(traderModuleAccessCheck));
			_sageVersionProvider = sageVersionProvider ?? throw new ArgumentException(nameof(sageVersionProvider));
		}

		/// <inheritdoc />
		public override bool IsCritical => true;

		protected override bool InternalValidate(T objectToValidate)
		{
			bool result = true;

			// For example, if the external id matches a trader with reference C001, a blank DTO
			// reference becomes C001, while C002 fails with a message listing C001, the external
			// id and C002.
			_externalIdResult = FindByExternalId(objectToValidate);
			if (_externalIdResult != null && _externalIdResult.SageObject != null)
			{
				if (String.IsNullOrWhiteSpace((objectToValidate as TraderDTO)?.AccountReference))
				{
					((TraderDTO) objectToValidate).AccountReference = _externalIdResult.SageObject.Reference;
				}
				else if ((objectToValidate as TraderDTO)?.AccountReference != _externalIdResult.SageObject.Reference)
				{
					string messageCode;
					if (objectToValidate is CustomerDTO)
					{
						messageCode = "CustomerExistsWithGivenExternalIdButWithDifferentReference";
					}
					else if (objectToValidate is SupplierDTO)
					{
						messageCode = "SupplierExistsWithGivenExternalIdButWithDifferentReference";
					}
					else
					{
						throw new Exception($"Wrong Trader type {objectToValidate}");
					}
					AddMessage(messageCode, new[] { _externalIdResult.SageObject.Reference, _externalIdResult.ExternalId, ((TraderDTO)objectToValidate).AccountReference });
					return false;
				}

				// OverwriteAllowed returns true unless a subclass overrides it, so by default an
				// existing match may be amended.
				if (!OverwriteAllowed(objectToValidate))
				{
					string messageCode;
					if (objectToValidate is CustomerDTO)
					{
						messageCode = "CannotAmendCustomer";
					}
					else if (objectToValidate is SupplierDTO)
					{
						messageCode = "CannotAmendSupplier";
					}
					else
					{
						throw new Exception($"Wrong Trader type {objectToValidate}");
					}
					AddMessage(messageCode, new[] { _externalIdResult.SageObject.Reference, _externalIdResult.ExternalId });
					return false;
				}
			}

			Sage.Accounting.TradeLedger.Trader trader = GetTrader(objectToValidate);

			// GetTrader returns null only after adding BlankAccountReference.
			if (trader == null)
			{
				return false;
			}

			// When the lookup result reports IsConfigure, the resolved trader is attached to it
			// and handed to SaveByExternalId.
			if (_externalIdResult != null && _externalIdResult.IsConfigure())
			{
				_externalIdResult.SageObject = trader;
				SaveByExternalId(_externalIdResult);
			}

			// Permission failures throw instead of adding messages, and CanAmend is required for
			// new traders too.
			if (trader.IsNew && !_traderModuleAccessCheck.CanAdd())
			{
				throw new Exception("You do not have permissions in Sage to add accounts. Please contact your Sage administrator.");
			}

			if (!_traderModuleAccessCheck.CanAmend())
			{
				throw new Exception("You do not have permissions permissions in Sage to amend accounts. Please contact your Sage administrator.");
			}

			if (objectToValidate is CustomerDTO)
	        {
	            // A supplied reference for a new customer conflicts with automatic numbering; the
	            // error is recorded but validation continues.
	            if (Sage.Accounting.SalesLedger.SalesLedgerFactory.Factory.Fetch().GenerateAccountReference && trader.IsNew && !string.IsNullOrWhiteSpace(objectToValidate.AccountReference))
	            {
	                AddMessage("RequiredValidator.ReferenceProvidedWhenSalesLedgerSettingAutoGenerateCustomerNumbersOn");
		            result = false;
	            }
	        }
	        else if (objectToValidate is SupplierDTO)
	        {
	            if (Sage.Accounting.PurchaseLedger.PurchaseLedgerFactory.Factory.Fetch().GenerateAccountReference && trader.IsNew && !string.IsNullOrWhiteSpace(objectToValidate.AccountReference))
	            {
	                AddMessage("RequiredValidator.ReferenceProvidedWhenPurchaseLedgerSettingAutoGenerateSupplierNumbersOn");
		            result = false;
				}
	        }
	        else
	        {
	            throw new Exception($"Wrong Trader type {objectToValidate}");
	        }

			if (objectToValidate.OnHold != null)
			{
				// If the trader is already on hold and the DTO keeps it on hold, validation stops,
				// though SageObject is still set so the trader stays reachable.
				if (trader.OnHold && trader.OnHold == objectToValidate.OnHold)
				{
					AddMessage("RequiredValidator.AccountOnHoldError", objectToValidate.Code);
					objectToValidate.SageObject = trader;
					return false;
				}
			}

			// A missing name is an error only for a new trader; an existing trader keeps its name.
			if(String.IsNullOrEmpty(objectToValidate.Name) && trader.IsNew)
			{
				AddMessage("CompanyValidator.BlankName");
				result = false;
			}
			else if(!String.IsNullOrEmpty(objectToValidate.Name))
			{
				trader.Name = objectToValidate.Name.TrimEnd();
			}

			objectToValidate.SageObject = trader;

	        if (objectToValidate.OnHold != null)
            {
                if (trader.OnHold != objectToValidate.OnHold)
                {
                    // A new trader cannot be created on hold; otherwise the on-hold flag is copied
                    // when it changes.
                    if (trader.IsNew && objectToValidate.OnHold.Value)
                    {
						AddMessage("NewAccountOnHold", objectToValidate.AccountReference);
                        return false;
                    }

                    trader.OnHold = objectToValidate.OnHold.Value;
                }
            }

	        // The status reason and active status are handled only when SageVersion is above 19.
	        if (_sageVersionProvider.SageVersion > 19)
	        {
                if (objectToValidate.Reason != null)
                {
                    // The trimmed reason is written only when it differs from the stored
                    // StatusReason.
                    if (((trader.TradingAccount.Fields["StatusReason"].Value).ToString() ?? "") != (objectToValidate.Reason.TrimEnd() ?? ""))
                    {
                        trader.TradingAccount.Fields["StatusReason"].Value = objectToValidate.Reason.TrimEnd();
                    }
                }

	            if (!String.IsNullOrWhiteSpace(objectToValidate.ActiveStatus))
	            {
		            // Changing the status of an existing trader requires CanAmendStatus and
		            // otherwise throws Sage200AccessException. This permission check runs before
		            // the value is validated.
		            bool isUpdate = !objectToValidate.IsNew && objectToValidate.ActiveStatus != trader.ActiveStatus();
		            if (isUpdate && !CheckActiveStatus())
		            {
			            throw new Sage200AccessException($"You cannot amend account {objectToValidate.AccountReference} status.");
		            }

		            // Accepted values ignore case and trailing spaces, so "hidden " stores key 1
		            // and "Active" stores key 0.
		            string activeStatus = objectToValidate.ActiveStatus.TrimEnd().ToUpper();
		            if (activeStatus != "ACTIVE" && activeStatus != "HIDDEN")
		            {
			            AddMessage("InvalidActiveStatus", new[] { objectToValidate.Code, objectToValidate.ActiveStatus });
			            return false;
		            }

		            if (objectToValidate.IsNew || isUpdate)
		            {
			            trader.TradingAccount.Fields["SYSAccountStatusDbKey"].Value = activeStatus == "ACTIVE" ? 0 : 1;
		            }
				}
				else if (objectToValidate.IsNew) //Default value
	            {
		            trader.TradingAccount.Fields["SYSAccountStatusDbKey"].Value = 0;
				}
            }

			// A trader on hold returns here, so its reference and short name are not copied.
			if(trader.OnHold == true)
			{
				return result;
			}

			// Earlier errors stop processing before the reference and short name are copied.
			if(!result)
			{
				return result;
			}

			if(String.IsNullOrWhiteSpace(trader.Reference) && trader.IsNew)
			{
				// A new trader with no reference takes the DTO's reference only when
				// AutoGenerateReference is true.
				if(objectToValidate.TraderBaseDTO.AutoGenerateReference == true && !String.IsNullOrWhiteSpace(objectToValidate.AccountReference))
				{
					trader.Reference = objectToValidate.AccountReference.TrimEnd();
				}
			}

            if (objectToValidate.ShortName != null)
            {
                trader.ShortName = objectToValidate.ShortName.TrimEnd();
            }

            return result;
		}

		protected bool CheckActiveStatus()
		{
			return _traderModuleAccessCheck.CanAmendStatus();
		}

		/// <summary>
		/// A blank reference is allowed only when AutoGenerateReference is true, in which case it
		/// becomes an empty string, or when the matching ledger generates references. A non-blank
		/// reference is looked up through FindTrader. When that finds nothing, or the reference is
		/// blank, a new trader is created and dto.IsNew becomes true. A trader that is found sets
		/// dto.IsNew to false.
		/// </summary>
		protected virtual Sage.Accounting.TradeLedger.Trader GetTrader(T dto)
		{
			Sage.Accounting.TradeLedger.Trader trader = null;

			if (string.IsNullOrEmpty(dto.AccountReference))
			{
				if (dto.TraderBaseDTO.AutoGenerateReference != true)
				{
		            if (dto is CustomerDTO)
		            {
	                    if (!Sage.Accounting.SalesLedger.SalesLedgerFactory.Factory.Fetch().GenerateAccountReference)
	                    {
	                        AddMessage("CompanyValidator.BlankAccountReference");
				            return null;
	                    }
		            }
		            else if (dto is SupplierDTO)
		            {
		                if (!Sage.Accounting.PurchaseLedger.PurchaseLedgerFactory.Factory.Fetch().GenerateAccountReference)
		                {
		                    AddMessage("CompanyValidator.BlankAccountReference");
			                return null;
		                }
		            }
		            else
		            {
		                throw new Exception($"Wrong Trader type {dto}");
		            }
				}
				else
		        {
		            dto.AccountReference = string.Empty;
		        }
			}

			if (trader == null)
			{
				// A whitespace-only reference skips the lookup and leads to a new trader.
				if (!string.IsNullOrWhiteSpace(dto.AccountReference))
				{
					trader = FindTrader(dto.AccountReference);
				}

				if (trader == null)
				{
					trader = CreateNewTrader();
					dto.IsNew = true;
				}
				else
				{
					dto.IsNew = false;
				}
			}

			return trader;
		}

		/// <summary>
		/// By default there is no external-id lookup, saving reports false, and overwriting is
		/// allowed.
		/// </summary>
		protected virtual ExternalIdResult<Sage.Accounting.TradeLedger.Trader> FindByExternalId(DTO.Base.BusinessDTO dto)
		{
			return null;
		}

		protected virtual bool SaveByExternalId(ExternalIdResult<Sage.Accounting.TradeLedger.Trader> dto)
		{
			return false;
		}

		protected virtual bool OverwriteAllowed(T dto)
		{
			return true;
		}

		/// <summary>
		/// Subclasses return the existing trader for a reference, or null when none exists.
		/// </summary>
		protected abstract Sage.Accounting.TradeLedger.Trader FindTrader(string accountReference);

		/// <summary>
		/// Subclasses create the unsaved trader used when no match is found.
		/// </summary>
		protected abstract Sage.Accounting.TradeLedger.Trader CreateNewTrader();

	}
}
