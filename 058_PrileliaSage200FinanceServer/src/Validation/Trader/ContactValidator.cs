/*
 * Validates up to ten contacts on a trader DTO and, while doing so, writes them onto the Sage
 * trader object it wraps. InternalValidate first runs checks across contacts: no role preferred on
 * two slots, at most one default, and the account role preferred only on the default contact. It
 * then calls SetContact for each position, which copies the fields, resolves the salutation and
 * applies up to five roles through SetContactRole. Role changes use helpers that keep mandatory or
 * account roles held and move a role's preference to another holder. Subclasses supply the
 * system-role lookup and how a new role is attached.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions.Commercials;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;
using Sage.Accounting.SystemManager;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
	public abstract class ContactValidator : Prilelia.Sage200.Server.Validation.DTOWarningValidator<TraderDTO>
	{
		/// <summary>
		/// Called by SetContactRole when a role slot has no existing role; the returned role is
		/// then marked dirty and used for the preferred-contact step.
		/// </summary>
		protected abstract Sage.Accounting.TradeLedger.TraderContactRole AddNewContactRole(Sage.Accounting.TradeLedger.TraderContact traderContact, SYSTraderContactRole newContactRole, RoleDTO contactDTO);
		/// <summary>
		/// Resolves a DTO role name to a system role type; a null result makes SetContactRole
		/// report InvalidRole.
		/// </summary>
		protected abstract SYSTraderContactRole GetSysTraderContactRole(string roleName);

		protected ContactValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
		{
		}

		protected override bool InternalValidate(TraderDTO objectToValidate)
		{
			var result = true;

			var oTrader = (Sage.Accounting.TradeLedger.Trader)objectToValidate.SageObject;

			// The list holds ten entries in Contact1 to Contact10 order, so list index plus one is
			// the position used in messages and passed to SetContact.
			List<ContactDTO> contactDTOs = new List<ContactDTO>
			{
				objectToValidate.Contact1,
				objectToValidate.Contact2,
				objectToValidate.Contact3,
				objectToValidate.Contact4,
				objectToValidate.Contact5,
				objectToValidate.Contact6,
				objectToValidate.Contact7,
				objectToValidate.Contact8,
				objectToValidate.Contact9,
				objectToValidate.Contact10
			};

			// This is a lazy query: GetRolesFromContact runs again each time groupings is
			// enumerated, here for the duplicate check and for the default/account-role loop.
			var groupings = contactDTOs.Select((contact, index) => new
			{
				ContactPosition = index + 1,
				Contact = contact,
				Roles = GetRolesFromContact(contact)
			});

			// Only preferred roles are kept, so the key is the role name plus "True"; a group of
			// two or more means one role is preferred more than once, e.g. "Sales" preferred on
			// Contact2 and Contact5.
			var duplicateRoleWithSamePreferredValue = groupings.SelectMany(x => x.Roles)
				.Where(x => !string.IsNullOrWhiteSpace(x.Role) && x.PreferredContact.HasValue && x.PreferredContact.Value)
				.GroupBy(r => $"{r.Role}{r.PreferredContact}")
				.Where(r => r.Count() > 1);

			if (duplicateRoleWithSamePreferredValue.Any())
			{
				// Only the first offending role name is reported, and validation stops before any
				// contact is written.
				AddMessage("ContactValidator.DuplicateRoleWithSamePreferredValue", duplicateRoleWithSamePreferredValue.ElementAtOrDefault(0).First().Role);
				return false;
			}

			// IsDefault is nullable; only an explicit true counts.
			var defaultContactsDTO = contactDTOs.Count(x => x.IsDefault == true);
			if (defaultContactsDTO > 1)
			{
				AddMessage("ContactValidator.MoreThan1ContactSetAsDefault");
				return false;
			}

			var accountRoleName = SYSTraderContactRoleFactory.Factory.FetchAccountRole().Role;
			var defaultContact = (position: 0, contact: (ContactDTO)null);
			var accountRolePreferred = (position: 0, contact: (ContactDTO)null);

			// If several slots match, the later position wins, though the checks above already
			// allow at most one default and one account-role preference.
			foreach (var contactGroup in groupings)
			{
				var dtoContact = contactGroup.Contact;
				if (dtoContact.IsDefault == true)
				{
					defaultContact = (contactGroup.ContactPosition, dtoContact);
				}
				if (contactGroup.Roles.Any(x => x.Role == accountRoleName && x.PreferredContact == true))
				{
					accountRolePreferred = (contactGroup.ContactPosition, dtoContact);
				}
			}

			if (defaultContact.contact != null && accountRolePreferred.contact != null)
			{
				// If the default contact and the contact preferring the account role are different
				// slots, validation fails.
				if (!defaultContact.contact.Equals(accountRolePreferred.contact))
				{
					AddMessage("ContactValidator.OnlyDefaultContactShouldHaveAccountRoleAsPreferredContact", accountRoleName);
					return false;
				}
			}
			else if(accountRolePreferred.contact != null)
			{
				// No default was requested but one contact prefers the account role, so the caller
				// is warned that this contact becomes the default, e.g. "Contact3 has ... role set
				// as PreferredContact".
				var warningOptions = new List<WarningOption>()
				{
					new WarningOption("AccountRoleSetAsPreferredContactWillBecomeDefaultContact",
						"Contact" + accountRolePreferred.position + " has " + accountRoleName + " role set as PreferredContact. It will become Default contact")
				};

				var warningMessage = CreateWarningMessageDTO(objectToValidate, "ContactWhichHasAccountRoleSetAsPreferredContactWillBecomeDefaultContact", new string[0], warningOptions);
				// Validation stops unless IgnoreWarning reports that this warning is ignored for
				// the DTO.
				if (!IgnoreWarning(objectToValidate, warningMessage))
				{
					return false;
				}
			}

			var contactPosition = 1;
			// Every slot is processed even after a failure, so messages for all positions are
			// gathered; result turns false if any SetContact fails.
			foreach (var contactDTO in contactDTOs)
			{
				if (!this.SetContact(oTrader, contactDTO, contactPosition, objectToValidate.IsNew))
				{
					result = false;
				}

				contactPosition++;
			}

			return result;
		}

		private IEnumerable<RoleDTO> GetRolesFromContact(ContactDTO contact)
		{
			return new List<RoleDTO>
			{
				contact.Role1,
				contact.Role2,
				contact.Role3,
				contact.Role4,
				contact.Role5
			};
		}

		/// <summary>
		/// Finds or creates the Sage contact for one slot, copies its fields, applies salutation
		/// and roles, then drops an untouched new contact or marks it as default. oContactModified
		/// is true only when the contact was created or taken over here, which is what makes it
		/// eligible for removal.
		/// </summary>
		private bool SetContact(Sage.Accounting.TradeLedger.Trader trader, ContactDTO contactDTO, int contactPosition, bool isNewTrader)
		{
			var result = true;

			var oContactModified = false;
			var oContact = (TraderContact)null;

			if (!isNewTrader)
			{
				// check if the primary key has been non-null and if so.
				// loop through all the database records and check to see if there is any match.
				// if a match has been found, load the matched TraderContact object.
				if (contactDTO.PrimaryKey != null)
				{
					foreach (TraderContact oTraderContact in trader.TraderContacts)
					{
						// Unsaved contacts have a DBNull key and are skipped; the rest are
						// compared with the DTO key as 64-bit integers.
						if (oTraderContact.PrimaryKey.DbValue != DBNull.Value)
						{
							if (contactDTO.PrimaryKey == Convert.ToInt64(oTraderContact.PrimaryKey.DbValue))
							{
								oContact = oTraderContact;
								break;
							}
						}
					}

					// if the loop finish and there is no match.
					// forward an error message indicating this error.
					if (oContact == null)
					{
						// The message is recorded but the method continues, and with oContact
						// still null a new contact is added below.
						AddMessage("ContactValidator.InvalidPrimaryKey", new[] { contactDTO.PrimaryKey.ToString(), contactPosition.ToString() });
					}
				}
			}
			else
			{
				// check if the primary key has been non-null and if so.
				// forward an error message indicating this error.
				if (contactDTO.PrimaryKey != null)
				{
					AddMessage("ContactValidator.DontProvidePrimaryKeyWhenCreatingCustomerOrSupplier", contactPosition.ToString());
				}

				// if there is already one contact existing in the new customer or supplier.
				// load that contact record in this local object instance.
				if (contactPosition == 1 && trader.TraderContacts.Count > 0)
				{
					// Only slot 1 reuses a contact already on the new trader; later slots get a
					// fresh contact from AddNew.
					oContact = (TraderContact)trader.TraderContacts[0];
					oContactModified = true;
				}
			}

			// if the TraderContact object has Null value, we will allocate the memory for it.
			if (oContact == null)
			{
				oContact = (TraderContact)trader.TraderContacts.AddNew();
				oContactModified = true;
			}

			// Cleared by any copy helper that sees a non-blank value; an all-blank slot skips
			// salutation and role handling.
			var isAllBlank = true;

			// The raw salutation text goes into the description; SetSalutation may later replace
			// the whole salutation object by code.
			CopyContactField(contactDTO.Salutation, oContact.Salutation.Description, s => oContact.Salutation.Description = s, ref isAllBlank);

			CopyContactField(contactDTO.FirstName, oContact.FirstName, s => oContact.FirstName = s, ref isAllBlank);
			CopyContactField(contactDTO.MiddleName, oContact.MiddleName, s => oContact.MiddleName = s, ref isAllBlank);
			CopyContactField(contactDTO.LastName, oContact.LastName, s => oContact.LastName = s, ref isAllBlank);

			// Country, area and subscriber number are copied separately, so a blank part clears
			// only that part.
			CopyPhoneNumber(contactDTO.TelephoneCountry, contactDTO.TelephoneArea, contactDTO.TelephoneNumber, oContact.DefaultTelephone, ref isAllBlank);
			CopyPhoneNumber(contactDTO.FaxCountry, contactDTO.FaxArea, contactDTO.FaxNumber, oContact.DefaultFax, ref isAllBlank);
			CopyPhoneNumber(contactDTO.MobileCountry, contactDTO.MobileArea, contactDTO.MobileNumber, oContact.DefaultMobile, ref isAllBlank);

			CopyContactField(contactDTO.Email, oContact.DefaultEmail.Value, s => oContact.DefaultEmail.Value = s, ref isAllBlank);
			CopyContactField(contactDTO.Website, oContact.DefaultWebsite.Value, s => oContact.DefaultWebsite.Value = s, ref isAllBlank);

			// if input is blank, it will not copy to Sage object
			// so we don't need to set it.
			if (!isAllBlank)
			{
				// A failed salutation lookup ends this slot before any role is applied.
				if (!SetSalutation(contactDTO, oContact))
				{
					return false;
				}

				var oRoleDTOs = GetRolesFromContact(contactDTO).ToList();
				// Within one contact duplicates are found by role name alone, regardless of the
				// preferred flag, e.g. Role1 and Role4 both "Sales".
				var duplicates = oRoleDTOs.Where(x => !string.IsNullOrWhiteSpace(x.Role)).GroupBy(r => r.Role).Where(r => r.Count() > 1);

				if (duplicates.Count() > 0)
				{
					AddMessage("ContactValidator.DuplicateRoleExists", new[] { duplicates.ElementAtOrDefault(0).First().Role, oContact.ContactName });
					return false;
				}

				var i = 1;
				// i is the 1-based role slot that SetContactRole pairs with the existing role at
				// index i-1; all five slots run even after a failure.
				foreach (var oRoleDTO in oRoleDTOs)
				{
					if (!this.SetContactRole(trader, oRoleDTO, oContact, i))
						result = false;

					i = i + 1;
				}
			}

			// if the TraderContact object is newly created and
			// there is no input data copied in,
			// the TraderContact object will be removed and not being saved.
			//
			// The TraderContact object will only be removed if it has been created or taken over
			// here and neither it nor its TraderContactRoles have been modified.
			if (oContactModified && !oContact.IsDirty && !oContact.TraderContactRoles.IsDirty)
			{
				// A contact created or taken over here that received no changes is removed so it
				// is not saved empty.
				trader.TraderContacts.Remove(oContact);
			}
			else if (contactDTO.IsDefault != null)
			{
				if (contactDTO.IsDefault == true)
				{
					// Only an explicit true sets the default; false leaves the trader's default
					// unchanged.
					trader.SetDefaultContact(oContact);
				}
			}

			return result;
		}

		private void CopyPhoneNumber(string dtoCountry, string dtoArea, string dtoNumber, TraderContactValue traderContactValue, ref bool isAllBlank)
		{
			CopyContactField(dtoCountry, traderContactValue.ValueCountryCode, s => traderContactValue.ValueCountryCode = s, ref isAllBlank);
			CopyContactField(dtoArea, traderContactValue.ValueAreaCode, s => traderContactValue.ValueAreaCode = s, ref isAllBlank);
			CopyContactField(dtoNumber, traderContactValue.ValueSubscriberNumber, s => traderContactValue.ValueSubscriberNumber = s, ref isAllBlank);
		}

		private void CopyContactField(string dtoVal, string sageObjField, Action<string> SetSageObjField, ref bool isAllBlank)
		{
			// Blank or null input becomes "", otherwise only trailing spaces are trimmed, e.g. "
			// Smith  " becomes "  Smith". So a blank input clears a non-empty Sage field, and the
			// setter runs only when the value differs.
			dtoVal = string.IsNullOrWhiteSpace(dtoVal) ? "" : dtoVal.TrimEnd();

			if (!dtoVal.Equals(sageObjField))
			{
				SetSageObjField(dtoVal?.TrimEnd());
			}

			if (!string.IsNullOrWhiteSpace(dtoVal))
				isAllBlank = false;
		}

		private bool SetSalutation(ContactDTO contactDTO, TraderContact traderContact)
		{
			// The current code is compared with the trimmed input, but the lookup below filters on
			// the input as given.
			if (String.IsNullOrEmpty(contactDTO.Salutation) || contactDTO.Salutation.Trim().Equals(traderContact.Salutation.Code))
				return true;

			var salutations = SalutationsFactory.Factory.CreateNew();
			salutations.Query.Filters.Add(new Filter("Code", contactDTO.Salutation));
			salutations.Find();

			if (salutations.IsEmpty)
			{
				AddMessage("TraderContact.InvalidSalutation", contactDTO.Salutation);
				return false;
			}

			// The first match replaces the salutation object set up earlier by CopyContactField.
			traderContact.Salutation = salutations.First;
			return true;
		}

		private bool SetContactRole(Sage.Accounting.TradeLedger.Trader trader, RoleDTO roleDTO, TraderContact traderContact, int index)
		{
			//if role or preferred contact is blank, no need to change.
			if (roleDTO == null || String.IsNullOrEmpty(roleDTO.Role))
			{
				return true;
			}

			TraderContactRole traderContactRole = null;
			// Slots beyond the contact's current role count have no existing role, so a new one is
			// added.
			if (index <= traderContact.TraderContactRoles.Count)
				traderContactRole = traderContact.TraderContactRoles[index - 1];

			// The role type is looked up and changed only when the slot is new or its name
			// differs, with null names compared as empty.
			if (traderContactRole == null || (traderContactRole.RoleName ?? "") != (roleDTO.Role ?? ""))
			{
				var sysTraderContactRole = GetSysTraderContactRole(roleDTO.Role);

				if (sysTraderContactRole == null)
				{
					AddMessage("InvalidRole", roleDTO.Role);
					return false;
				}

				if (traderContactRole != null)
				{
					// The type change is refused for a preferred role used with documents, or when
					// it would leave a mandatory or account role without a holder.
					if (!TryChangeRoleType(trader.TraderContacts, traderContactRole, sysTraderContactRole))
						return false;

					traderContactRole.ContactRole = sysTraderContactRole;
				}
				else
				{
					traderContactRole = AddNewContactRole(traderContact, sysTraderContactRole, roleDTO);

					// if there isn't a contact with that role type set as preferred.
					// setting the contact that was added as preferred one.
					if (!HasAnyContactHasPreferredRole(trader.TraderContacts, traderContactRole))
					{
						// The DTO is changed so the preferred-contact step below makes this
						// contact preferred for a role that no other contact prefers.
						roleDTO.PreferredContact = true;
					}
				}

				// Contact, role and trader are marked dirty so SetContact does not remove the
				// contact as untouched.
				traderContact.IsDirty = true;
				traderContactRole.IsDirty = true;
				trader.IsDirty = true;
			}

			if (roleDTO.PreferredContact != null )
			{
				// A new role always passes this check when a preference is given, even if the flag
				// already matches.
				if (roleDTO.PreferredContact.Value != traderContactRole.IsPreferredContact || traderContactRole.IsNew)
				{
					if (roleDTO.PreferredContact.Value)
					{
						if (!trader.SetPreferredContact(traderContact, traderContactRole.ContactRole))
						{
							AddMessage("ContactValidator.UnableToSetPreferredRole");
							return false;
						}
					}
					else
					{
						// With a single contact the unset is skipped, yet the objects are still
						// marked dirty below.
						if (trader.TraderContacts.Count > 1 && !TryUnSetPreferredContactForRole(trader.TraderContacts, traderContactRole))
							return false;
					}
					
					traderContact.IsDirty = true;
					traderContactRole.IsDirty = true;
					trader.IsDirty = true;
				}
			}

			return true;
		}

		/// <summary>
		/// True when some other role object on any contact with the same role name is preferred;
		/// the passed role is skipped by identity.
		/// </summary>
		private bool HasAnyContactHasPreferredRole(TraderContacts contacts, TraderContactRole contactRole)
		{
			foreach (TraderContact currentContact in contacts)
			{
				foreach (TraderContactRole role in currentContact.TraderContactRoles)
				{
					if (role.IsSameObject(contactRole))
						continue;

					if ((role.RoleName ?? "") != (contactRole.RoleName ?? ""))
						continue;

					if (role.IsPreferredContact)
						return true;
				}
			}

			return false;
		}

		private bool TryUnSetPreferredContactForRole(TraderContacts contacts, TraderContactRole role)
		{
			// Another contact already holds the preference, so no replacement is needed.
			if (HasAnyContactHasPreferredRole(contacts, role))
				return true;

			var contactRole = role.ContactRole;
			var currentPreferredContact = role.Contact;

			var contactsWithThisRole = Sage.Accounting.TradeLedger.Trader.GetContacts(contacts, contactRole);

			// The preference can move only when exactly two contacts hold this role type; e.g. if
			// A (preferred) and B both hold "Sales", unsetting A makes B preferred. One holder
			// cannot be unset, and zero or three or more give no single alternative.
			if (contactsWithThisRole.Count == 1)
			{
				AddMessage("ContactValidator.CannotUnsetPreferred", role.RoleName);
				return false;
			}
			else if (contactsWithThisRole.Count != 2)
			{
				AddMessage("ContactValidator.NotEnoughRolesToSetPreferred", role.RoleName);
				return false;
			}

			// now get the alternative contact
			var alternativeContact = this.GetAlternativeContact(contactsWithThisRole, currentPreferredContact);
			if (alternativeContact != null)
			{
				// and set it to preferred contact
				Sage.Accounting.TradeLedger.Trader.SetPreferredContact(contacts, alternativeContact, contactRole);
			}
			return true;

		}

		/// <summary>
		/// Returns the first contact unless it is oOldContact, then the second, or null when there
		/// is none.
		/// </summary>
		private TraderContact GetAlternativeContact(MetaDataObjectCollection metaDataObjectCollections,
			TraderContact oOldContact)
		{
			var oTraderContactRole = (TraderContact)metaDataObjectCollections.First;

			if (oTraderContactRole == null)
				return null;

			if (!oTraderContactRole.IsSameObject(oOldContact))
			{
				return oTraderContactRole;
			}
			else
			{
				if (metaDataObjectCollections.Count <= 1)
					return null;

				oTraderContactRole = ((TraderContact)metaDataObjectCollections[1]);
			}

			return oTraderContactRole;
		}

		/// <summary>
		/// Decides whether the role may switch from its current type to oNewRoleType, adding a
		/// message for refused cases.
		/// </summary>
		private bool TryChangeRoleType(TraderContacts contacts, TraderContactRole oRole, SYSTraderContactRole oNewRoleType)
		{
			var oOldRoleType = oRole.ContactRole;
			// Is there really a change in role type ?
			if (oNewRoleType.IsSameObject(oRole.ContactRole))
			{
				// An unchanged type returns false with no message, which makes SetContactRole
				// fail.
				return false;
			}

			// Is this role preferred and the required to be used with documents ?
			if (oRole.IsPreferredContact && oOldRoleType.UseWithDocuments)
			{
				AddMessage("ContactValidator.RoleUseWithDocuments", oRole.RoleName);
				return false;
			}

			// Is this role mandatory or an account role and the PreferredContact has not changed (The role has gone to another given contact) ?
			if (!oRole.IsPreferredContact && !oOldRoleType.IsMandatory && !oOldRoleType.IsDefaultRole)
			{
				// A non-preferred role of an optional, non-account type can change freely.
				return true;
			}

			// Is the role already being used on another TraderContact ?
			var roleContactsCollection = Sage.Accounting.TradeLedger.Trader.GetContacts(contacts, oOldRoleType);
			// When only one contact holds the old mandatory or account role type, the change is
			// refused.
			if (roleContactsCollection.Count == 1)
			{
				// Is the old role Mandatory or an account role ?
				if (oOldRoleType.IsMandatory || oOldRoleType.IsDefaultRole)
				{
					this.AddMessage("ContactValidator.MandatoryRole", oOldRoleType.Role);
					return false;
				}
			}

			return true;
		}
	}
}
