/*
 * Copies credit-review and credit-terms fields from a TraderDTO onto the Sage Trader held in its
 * SageObject, so SageObject must already hold a Trader before this runs. InternalValidate first
 * sets the message parameters, then runs the review step and the terms step. The review step only
 * copies values. The terms step looks up the named credit bureau and credit position and fails
 * when either name has no match. A null DTO field leaves the matching Trader value unchanged, and
 * several fields are written only when they differ from the current value.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{					 
	public class CreditTermsValidator : DTOValidatorBase<TraderDTO>
	{
		/// <summary>
		/// Its ActiveUserName is recorded as the author when the credit memo note is replaced.
		/// </summary>
		private ISageVersionProvider _sageVersionProvider;

		public CreditTermsValidator(ISageVersionProvider sageVersionProvider)
		{
			_sageVersionProvider = sageVersionProvider ?? throw new ArgumentNullException(nameof(sageVersionProvider));
		}


		/// <summary>
		/// Always two entries, Bureau then CreditPosition, either of which may be null; they become
		/// the parameters of the messages this validator adds.
		/// </summary>
		protected List<string> GetMessages(TraderDTO dto)
		{
			return new[] { dto.Bureau, dto.CreditPosition }.ToList();
		}

		protected override bool InternalValidate(TraderDTO objectToValidate)
		{
			bool result = true;

			// Set before either step runs, so the bureau and credit-position messages can use
			// these values.
			MessageParameters = GetMessages(objectToValidate);

			Sage.Accounting.TradeLedger.Trader trader = objectToValidate.SageObject as Sage.Accounting.TradeLedger.Trader;

			// Both steps always run, even if the first fails. PopulateCreditReview returns true on
			// every path, so in practice the result depends only on PopulateCreditTerms.
			if (!PopulateCreditReview(trader, objectToValidate))
			{
				result = false;
			}

			if (!PopulateCreditTerms(trader, objectToValidate))
			{
				result = false;
			}

			return result;
		}

		private bool PopulateCreditReview(Sage.Accounting.TradeLedger.Trader trader, TraderDTO copyFrom)
		{		   
			if(copyFrom.AccountOpenedDate != null)
			{
			    // AccountOpened is written only when it differs; the other review dates are
			    // written whenever they are supplied.
			    if (trader.CreditInfo.AccountOpened != copyFrom.AccountOpenedDate.Value)
			    {
			        trader.CreditInfo.AccountOpened = copyFrom.AccountOpenedDate.Value;
			    }
			}

			if(copyFrom.LastCreditReviewDate != null)
			{
				trader.CreditInfo.LastCreditReview = copyFrom.LastCreditReviewDate.Value;
			}

			if(copyFrom.NextCreditReviewDate != null)
			{
				trader.CreditInfo.NextCreditReview = copyFrom.NextCreditReviewDate.Value;
			}
			
			if(copyFrom.ApplicationDate != null)
			{
				trader.CreditInfo.ApplicationDate = copyFrom.ApplicationDate.Value;
			}
			
			if(copyFrom.DateReceived != null)
			{
				trader.CreditInfo.DateReceived = copyFrom.DateReceived.Value;
			}
			
			if(copyFrom.Memo != null)
			{
			    // The memo is replaced when no note exists or when its text differs, with null
			    // text treated as empty. For example, an existing note "abc" with Memo "abc"
			    // causes no write.
			    if (trader.CreditInfo.TraderCreditMemoNote == null  || (trader.CreditInfo.TraderCreditMemoNote != null && (trader.CreditInfo.TraderCreditMemoNote.Note ?? "" ) != (copyFrom.Memo ?? "" ) ))
                {
                    trader.CreditInfo.SetTraderCreditMemoNote(copyFrom.Memo, _sageVersionProvider.ActiveUserName);
                    // CreditInfo is marked dirty as soon as the note is replaced.
                    trader.CreditInfo.IsDirty = true;
                }
			}

            return true;
		}

		private bool PopulateCreditTerms(Sage.Accounting.TradeLedger.Trader trader, TraderDTO copyFrom)
		{
			bool result = true;

			// A null or empty Bureau skips the lookup and keeps the current bureau.
			if (!String.IsNullOrEmpty(copyFrom.Bureau))
			{
				if (!FindBureau(copyFrom, trader))
				{
					AddMessage("CreditTermsValidator.InvalidBureau");
					result = false;
				}
			}

			if (!String.IsNullOrEmpty(copyFrom.CreditPosition))
			{
				if (!FindCreditPosition(trader, copyFrom))
				{
					AddMessage("CreditTermsValidator.InvalidCreditPosition");
					result = false;
				}
			}
			
			// TermsAgreed is written only when it differs from the current value.
			if(copyFrom.TermsAgreed != null)
			{
			    if (copyFrom.TermsAgreed.Value != trader.CreditInfo.TermsAgreed)
			    {
			        trader.CreditInfo.TermsAgreed = copyFrom.TermsAgreed.Value;
			    }
			}
			
			if(copyFrom.TradingTerms != null)
			{
				// Trailing spaces are removed, and an empty string is still written, which clears
				// the value.
				trader.CreditInfo.TradingTerms = copyFrom.TradingTerms.TrimEnd();
			}
			
			if(copyFrom.CreditReference != null)
			{
				trader.CreditInfo.CreditReference = copyFrom.CreditReference.TrimEnd();
			}

			return result;
		}

		bool FindBureau(TraderDTO copyFrom, Sage.Accounting.TradeLedger.Trader trader)
		{	  
			SYSCreditBureaus bureaux = SYSCreditBureausFactory.Factory.CreateNew();
			// Matches the bureau by its trimmed name; when nothing is found the method returns
			// false and the caller adds InvalidBureau.
			bureaux.Query.Filters.Add(new Sage.ObjectStore.Filter("Name", copyFrom.Bureau.Trim()));
			bureaux.Find();
			if(bureaux.First == null)
			{
				return false;
			}
			
			// Reassigns the bureau only when the current bureau's name differs from the trimmed
			// input, so an unchanged bureau is not touched.
			if((trader.CreditInfo.SYSCreditBureau.Name ?? "") != (copyFrom.Bureau.Trim() ?? ""))
			{
				trader.CreditInfo.SYSCreditBureau = bureaux.First;
			}

			return true;
		}

		bool FindCreditPosition(Sage.Accounting.TradeLedger.Trader trader, TraderDTO copyFrom)
		{	   
			// Empty input counts as valid here, which matches the caller's own guard.
			if(String.IsNullOrEmpty(copyFrom.CreditPosition))
			{
				return true;
			}

			var creditPosition = SYSCreditPositionsFactory.Factory.CreateNew();
			// The lookup filter uses the untrimmed name, although the comparison below trims it.
			creditPosition.Query.Filters.Add(new Sage.ObjectStore.Filter("Name", copyFrom.CreditPosition));
			creditPosition.Find();
			if(creditPosition.First == null)
			{
				return false;
			}

			// Reassigns the position only when both its name and its ID differ. Unlike the bureau
			// change, this one marks the DTO, not CreditInfo, as dirty.
			if((trader.CreditInfo.SYSCreditPosition.Name ?? "") != (copyFrom.CreditPosition.Trim() ?? "") && trader.CreditInfo.SYSCreditPosition.SYSCreditPositionID != creditPosition.First.SYSCreditPositionID)
			{
				trader.CreditInfo.SYSCreditPosition = creditPosition.First;
				copyFrom.IsDirty = true;
			}

			return true;
		}
	}
}
