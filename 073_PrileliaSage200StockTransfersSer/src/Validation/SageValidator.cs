/*
 * Builds a Sage location movement transfer from a stock transfer DTO and runs Sage's own
 * validation on it, turning the stock warnings Sage raises into validation messages. Each caught
 * warning is registered as allowable on the transfer, and the build and validation are retried in
 * a loop until Validate passes or a non-warning Sage error ends it. The Ltm property owns the
 * transfer being validated and rolls back and disposes any object it replaces. The finally block
 * clears the allowed warnings and the field once the loop is about to stop.
 */
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server.StockTransfer;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using static Sage.Accounting.Application;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using System;
using System.Linq;

namespace Prilelia.Sage200.StockTransfers.Server.Validation
{
	public class SageValidator : Sage200.Server.Validation.DTOWarningValidator<StockTransferDTO>
	{
		#region Declarations
		/// <summary>
		/// Builds the Sage object from the DTO; the same instance is used on every retry.
		/// </summary>
		private IStockTransferDAO _stockTransferDAO;
		private LocationMovementTransfer _ltm;
		// Magic Strings are bad!
		private const string GENERAL_MESSAGE = "general";
		#endregion

		#region Constructors
		public SageValidator(IValidatorServiceAggregate validatorServiceAggregate, IStockTransferDAO stockTransferDAO) : base(validatorServiceAggregate)
		{
			// Check the given parameters
			Ensure.IsNotNull(nameof(stockTransferDAO), stockTransferDAO);

			// Save the parameters
			_stockTransferDAO = stockTransferDAO;
		}
		
		/// <summary>
		/// Owns the transfer currently under validation. Assigning a different object discards the
		/// old one's changes and disposes it; assigning the same object, or assigning while the
		/// field is null, only stores the value.
		/// </summary>
		private LocationMovementTransfer Ltm
		{
			get
			{
				return _ltm;
			}
			set
			{
				// If we are giving it a new value, make sure to discard any changes
				if (_ltm != null && !_ltm.Equals(value))
				{
					_ltm.DiscardChanges();
					_ltm.Dispose();
				}

				_ltm = value;
			}
		}
		#endregion

		protected override bool InternalValidate(StockTransferDTO transfer)
		{
			// result only ever moves from true to false, so one unignored warning fails the whole
			// validation even if a later retry passes. recursive decides whether the loop runs
			// again.
			bool result = true, recursive = false;
			Ltm = new LocationMovementTransfer();
			// Passed to BuildSageObject; it becomes true after any of the four stock-level
			// warnings that replace the transfer.
			bool warningsAccepted = false;
			do
			{
				try
				{
					// Build the SageObject
					Ltm = _stockTransferDAO.BuildSageObject(transfer, Ltm, warningsAccepted, false);
					// The DAO receives the current transfer and returns the one to validate; if it
					// returns a different object, the setter disposes the old one. Storing it on
					// the DTO before Validate means the DTO holds it even when Validate throws.
					transfer.SageObject = Ltm;

					// Perform the Sage Validation locations movement transfer
					Ltm.Validate();

					// If we made it this far, there are no more exceptions
					// therefore we don't want to do it again
					recursive = false;
				}
				catch (StockLevelBelowZeroException e)
				{
					
					// The exception text becomes the message parameter, and the warning fails the
					// result unless IgnoreWarning accepts it under the Generic key.
					MessageParameters = new[] { e.Message }.ToList();
					if (!IgnoreWarning(transfer, "Generic"))
					{
						result = false;
					}

					// Each of the four stock-level catches allows its own warning plus the ones
					// after it in this chain. For example, a below-zero warning also allows
					// insufficient free stock, below minimum and below reorder, so the next pass
					// does not stop on them.
					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(StockLevelBelowZeroException));
					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(InsufficientFreeStockException));
					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(StockItemHoldingBelowMinimumLevelException));
					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(StockItemHoldingBelowReorderLevelException));

					// A fresh transfer replaces the one the warnings were registered on. The
					// setter discards and disposes the old one, and the next pass builds from
					// scratch with warningsAccepted set.
					Ltm = new LocationMovementTransfer();
					warningsAccepted = true;
					recursive = true;
				}
				catch (InsufficientFreeStockException e)
				{
					MessageParameters = new[] { e.Message }.ToList();

					if (!IgnoreWarning(transfer, "Generic"))
					{
						result = false;
					}

					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(InsufficientFreeStockException));
					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(StockItemHoldingBelowMinimumLevelException));
					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(StockItemHoldingBelowReorderLevelException));

					Ltm = new LocationMovementTransfer();
					warningsAccepted = true;
					recursive = true;
				}
				catch (StockItemHoldingBelowMinimumLevelException e)
				{
					MessageParameters = new[] { e.Message }.ToList();

					if (!IgnoreWarning(transfer, "Generic"))
					{
						result = false;
					}

					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(StockItemHoldingBelowMinimumLevelException));
					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(StockItemHoldingBelowReorderLevelException));

					Ltm = new LocationMovementTransfer();
					warningsAccepted = true;
					recursive = true;
				}
				catch (StockItemHoldingBelowReorderLevelException e)
				{
					MessageParameters = new[] { e.Message }.ToList();
					if (!IgnoreWarning(transfer, "Generic"))
					{
						result = false;
					}

					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(StockItemHoldingBelowReorderLevelException));

					Ltm = new LocationMovementTransfer();
					warningsAccepted = true;
					recursive = true;
				}
				catch (StockItemHoldingExceedsMaximumException e)
				{
					MessageParameters = new[] { e.Message }.ToList();
					if (!IgnoreWarning(transfer, "Generic"))
					{
						result = false;
					}

					// Unlike the four catches above, this one and the three after it keep the same
					// transfer and leave warningsAccepted unchanged, allowing only their own
					// warning before retrying.
					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(StockItemHoldingExceedsMaximumException));
					recursive = true;
				}
				catch (InsufficientFreeStockDUPEException e)
				{
					MessageParameters = new[] { e.Message }.ToList();
					if (!IgnoreWarning(transfer, "Generic"))
					{
						result = false;
					}

					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(InsufficientFreeStockDUPEException));
					recursive = true;
				}
				catch (Ex20591Exception e)
				{
					MessageParameters = new[] { e.Message }.ToList();
					if (!IgnoreWarning(transfer, "Generic"))
					{
						result = false;
					}

					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(Ex20591Exception));
					recursive = true;
				}
				catch (IdenticalCreditDebitCodesException e)
				{
					MessageParameters = new[] { e.Message }.ToList();
					if (!IgnoreWarning(transfer, "Generic"))
					{
						result = false;
					}

					Sage.Accounting.Application.AllowableWarnings.Add(Ltm, typeof(IdenticalCreditDebitCodesException));
					recursive = true;
				}
				catch (SageAccountingException e)
				{
					// Any other Sage accounting error fails validation with the Generic message
					// and stops the loop without allowing any warning.
					result = false;
					MessageParameters = new[] { e.Message }.ToList();
					AddMessage("Generic");
					recursive = false;
				}
				finally
				{
					// This runs only once the loop ends, so a retry keeps the transfer and its
					// allowed warnings. The field is cleared without disposing the transfer.
					if (!recursive)
					{
						Sage.Accounting.Application.AllowableWarnings.DeleteAll(Ltm);
						_ltm = null;
					}
				}
			} while (recursive);
			// True only when no pass hit an unignored warning or a general Sage error.
			return result;
		}
	}
}
