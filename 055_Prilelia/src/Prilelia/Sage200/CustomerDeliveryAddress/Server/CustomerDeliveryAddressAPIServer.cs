/*
 * Serves the customer delivery address API. Lookups pass straight to the DAO, and PrintItems runs
 * one report over the accounts of the given customer references. InternalSave validates a whole
 * batch and then writes it: InternalValidate runs the account group on each account and then the
 * line group on that account's address lines. Those validators attach Sage objects to the DTOs,
 * which InternalSaveCustomerDeliveryAddress deletes and updates in one transaction and
 * DisposeObjects then releases. Validation must come before the write, because the write casts the
 * SageObject values the validators set.
 */
using Prilelia.API.Common;
using Prilelia.API.Common.Licence;
using Prilelia.API.Types;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.CustomerDeliveryAddress.Server.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.CustomerDeliveryAddress;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Interfaces;
using static Sage.Accounting.Application;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SOP;
using Sage.ObjectStore;

namespace Prilelia.Sage200.CustomerDeliveryAddress.Server
{
    [DataContract]
    public class CustomerDeliveryAddressAPIServer : S200BusinessAPI, ICustomerDeliveryAddressAPI
    {
        private readonly ICustomerDeliveryAddressDAO _customerDeliveryAddressDAO;
        /// <summary>
        /// Validator group run once per account DTO; ObjectBindings fills it with the customer,
        /// duplicate-check and missing-items validators.
        /// </summary>
        private readonly IDTOValidatorGroup _customerValidationGroup;
        /// <summary>
        /// Validator group run once per address line DTO, holding the line validator that builds
        /// the CustDeliveryAddress.
        /// </summary>
        private readonly IDTOValidatorGroup _customerValidationItemGroup;

        /// <summary>
        /// Both groups have the same type, so only their position tells them apart, and
        /// ObjectBindings resolves each one by name. Any null argument throws
        /// ArgumentNullException.
        /// </summary>
        public CustomerDeliveryAddressAPIServer(
            IAPIServiceAggregate apiServiceAggregate,
            ICustomerDeliveryAddressDAO customerDeliveryAddressDAO,
            IDTOValidatorGroup customerValidationGroup,
            IDTOValidatorGroup customerValidationItemGroup
            ) : base(apiServiceAggregate)
        {
            _customerDeliveryAddressDAO = customerDeliveryAddressDAO ?? throw new System.ArgumentNullException(nameof(customerDeliveryAddressDAO));
            _customerValidationGroup = customerValidationGroup ?? throw new System.ArgumentNullException(nameof(customerValidationGroup));
            _customerValidationItemGroup = customerValidationItemGroup ??
                                    throw new System.ArgumentNullException(nameof(customerValidationItemGroup));
        }

        protected override ModuleTypeEnum CurrentModule => ModuleTypeEnum.CustomerDeliveryAddress;

        protected override LicenceService LicenceServiceFactory()
        {
            // Both licence types in this module return the same enterprise and standard product
            // codes.
            return InternalLicenceServiceFactory<CustomerDeliveryAddressExLicence, CustomerDeliveryAddressLicence>();
        }

        /// <summary>
        /// Makes the same DAO call as GetCustomerDeliveryAddressDetails, passing the argument
        /// through as one value.
        /// </summary>
        public CustomerDeliveryAddressDTO GetDeliveryAddress(string customers)
        {
            return _customerDeliveryAddressDAO.GetCustomerDeliveryAddressDetails(customers);
        }

        public CustomerDeliveryAddressDTO GetCustomerDeliveryAddressDetails(string GetCustomerDeliveryAddressDetails)
        {
            return _customerDeliveryAddressDAO.GetCustomerDeliveryAddressDetails(GetCustomerDeliveryAddressDetails);
        }

        /// <summary>
        /// Prints the delivery addresses of the customers given in one report over their accounts,
        /// with the layout named (a leading '#' marks a layout picked from the list); false when
        /// none of the references names a customer.
        /// </summary>
        public bool PrintItems(System.Collections.Generic.List<string> items, string useLayout)
        {
            // An empty or null list counts as success and returns before the layout is checked, so
            // a blank layout only throws when there is something to print.
            if (items == null || items.Count == 0)
                return true;

            if (string.IsNullOrWhiteSpace(useLayout))
                throw new System.ArgumentNullException(nameof(useLayout));

            var keys = new System.Collections.Generic.List<object>();
            // Each reference is fetched and disposed in turn, and only its primary key value is
            // kept. References that match no customer are skipped without a message, so ["A001",
            // "NOPE"] with only A001 on file yields one key and still prints.
            foreach (var reference in items)
            {
                using (var customer = CustomerFactory.Factory.Fetch(reference))
                {
                    if (customer != null)
                        keys.Add(customer.PrimaryKey.Value);
                }
            }

            // Returns false only when every reference missed, so nothing is sent to the report.
            if (keys.Count == 0)
                return false;

            var criteria = new Sage.Accounting.Reporting.Criteria();
            var criterion = criteria.Add();
            // All keys go into one criterion on the customer account ID, so the report runs once
            // over every matched account.
            criterion.Name = "Key_SLCustomerAccounts_SLCustomerAccountID";
            criterion.Values = keys.ToArray();
            var report = ReportingService.CreateReport();
            // TrimStart removes every leading '#', so both "#Delivery" and "##Delivery" become
            // "Delivery".
            report.FileName = useLayout.TrimStart('#');
            report.OutputMode = Sage.Accounting.Reporting.OutputModeEnum.Print;
            report.Criteria = criteria;
            report.Run();
            return true;
        }

        public override MainBusinessDTO InternalSave(MainBusinessDTO businessDto)
        {
            RegisterInstancesAndReset();

            if (businessDto == null)
            {
                throw new System.Exception("No data to save");
            }

            // A DTO of any other type fails this cast before the try, so DisposeObjects does not
            // run for it.
            var customerDeliveryAddressBaseDto = (CustomerDeliveryAddressBaseDTO)businessDto;
            try
            {
                var validationGroup = InternalValidate(customerDeliveryAddressBaseDto, ValidationMode.Save);
                // Nothing is written if any validator added an error or an unanswered warning, so
                // one bad line blocks the whole batch. A warning answered on an earlier call stays
                // on the list of a batch sent again in process, marked as ignored.
                if (!validationGroup.HasErrorsOrCancelledWarnings)
                {
                    InternalSaveCustomerDeliveryAddress(customerDeliveryAddressBaseDto);
                }

                // The same instance comes back whether or not anything was written, so the caller
                // must inspect it to tell.
                return customerDeliveryAddressBaseDto;
            }
             finally
            {
                // Runs after a validation failure, a completed save or an exception alike.
                DisposeObjects(customerDeliveryAddressBaseDto);
            }
        }



        /// <summary>
        /// Responsible for saving the information of the CustomerAddress 
        /// </summary>
        private void InternalSaveCustomerDeliveryAddress(CustomerDeliveryAddressBaseDTO baseDto)
        {
            CustomerDeliveryAddresList customerAddresses = baseDto.CustomerDeliveryAddressList;

            PersistentObjectTransaction transaction = null;

            try
            {
                // One in-memory rollback transaction spans every account in the batch, so an
                // exception from any Delete or Update skips the commit for all of them.
                transaction = new PersistentObjectTransaction(RollbackStorageType.InMemory);

                foreach (CustomerDeliveryAddressDTO customerDeliveryAddress in customerAddresses)
                {
                    EventPublisher.Publish(new ShowProgressEvent(
                        string.Concat("Saving ", customerDeliveryAddress.AccountReference)));

                    // The flag is nullable: only true runs the deletes, while false or null skips
                    // ItemsToDelete entirely.
                    if (customerDeliveryAddress.DeleteNonExistingLine == true)
                    {
                        foreach (object itemToDelete in customerDeliveryAddress.ItemsToDelete)
                        {
                            ((CustDeliveryAddress)itemToDelete).Delete();
                            // IsSaved is set inside the loop, so it turns true only when at least
                            // one address is deleted.
                            customerDeliveryAddress.IsSaved = true;
                        }
                    }

                    foreach (CustomerDeliveryAddressItemDTO addressDto in customerDeliveryAddress.CustomerDeliveryAddressItemList)
                    {
                        // The line validator stored this object; a line that was never validated
                        // would give null here.
                        var sageCustomerDeliveryAddress = (CustDeliveryAddress)addressDto.SageObject;

                        // Only the exact string "Y" sets the default flag. Any other value,
                        // including "y", leaves the flag as loaded, and nothing here clears it.
                        if(addressDto.IsDefault == "Y")
                        {
                            sageCustomerDeliveryAddress.ThisIsDefaultAddress = true;
                        }

                        sageCustomerDeliveryAddress.Update();
                    }
                }

                transaction.Commit();
                transaction.Dispose();
            }
            finally
            {
                transaction.Dispose();
            }
        }

        /// <summary>
        /// Releases every Sage object the validators attached, so no Sage handles outlive the call.
        /// The address lines stay: in process the client sends this same DTO again after a warning.
        /// </summary>
        private void DisposeObjects(CustomerDeliveryAddressBaseDTO baseDto)
        {
            // Every cleanup step sits in one try with an empty catch, so a failure stops cleanup
            // of the remaining accounts without replacing any exception from the save.
            try
            {
                foreach (CustomerDeliveryAddressDTO customerDeliveryAddress in baseDto.CustomerDeliveryAddressList)
                {
                    // Only accounts holding a Customer are cleaned; line objects under an account
                    // without one stay attached.
                    if (customerDeliveryAddress.SageObject != null)
                    {
                        var sageCustomer = (Customer)customerDeliveryAddress.SageObject;
                        AllowableWarnings.DeleteAll(sageCustomer);
                        sageCustomer.Dispose();
                        customerDeliveryAddress.SageObject = null;

                        // Objects queued for deletion are disposed and the list is emptied, so a
                        // repeated call on the same DTO starts with none.
                        foreach (object itemToDelete in customerDeliveryAddress.ItemsToDelete!)
                        {
                            if (itemToDelete != null)
                            {
                                ((CustDeliveryAddress)itemToDelete).Dispose();
                            }
                        }
                        customerDeliveryAddress.ItemsToDelete.Clear();

                        // The index-to-address map that the line validator reads existing
                        // addresses from is disposed and emptied the same way.
                        foreach (var mapping in customerDeliveryAddress.DescriptionSageMapping!)
                        {
                            if (mapping.Value != null)
                            {
                                ((CustDeliveryAddress)mapping.Value).Dispose();
                            }

                        }
                        customerDeliveryAddress.DescriptionSageMapping.Clear();

                        foreach (CustomerDeliveryAddressItemDTO customerDeliveryAddressItemDto in customerDeliveryAddress
                                     .CustomerDeliveryAddressItemList)
                        {
                            if (customerDeliveryAddressItemDto?.SageObject != null)
                            {
                                var sageDeliveryAddress =
                                    (CustDeliveryAddress)customerDeliveryAddressItemDto.SageObject;
                                AllowableWarnings.DeleteAll(sageDeliveryAddress);
                                sageDeliveryAddress.Dispose();
                                customerDeliveryAddressItemDto.SageObject = null;
                            }
                        }

                        // Resetting the flag to null means the delete step does not run on a
                        // resend unless the flag is set again.
                        customerDeliveryAddress.DeleteNonExistingLine = null!;
                    }
                }
            }
            catch
            {
            }
        }


        protected override MainBusinessDTO InternalValidate(MainBusinessDTO batchDTO, ValidationMode validationMode)
        {
            var customerDeliveryAddressDTO = (CustomerDeliveryAddressBaseDTO)batchDTO;

            // Permission is checked before any validation and throws for the whole batch, whatever
            // the validation mode.
            if (!ModuleAccessCheck.CanAmend())
            {
                throw new System.Exception("Not allowed to amend or add customer delivery address");
            }

            foreach (CustomerDeliveryAddressDTO customerDelivery in customerDeliveryAddressDTO.CustomerDeliveryAddressList)
            {
                EventPublisher.Publish(new ShowProgressEvent("Validating " + customerDelivery.AccountReference));
                // The mode is set on the shared group before each account, because one group
                // instance serves every account.
                _customerValidationGroup.ValidationMode = validationMode;
                // An account failure ends validation at once, so its lines and any later accounts
                // are not checked. The line validator reads the Customer from the account's
                // SageObject, so its lines cannot run without one.
                if (!_customerValidationGroup.Validate(customerDelivery))
                {
                    return batchDTO;
                }

                _customerValidationItemGroup.ValidationMode = validationMode;
                foreach (CustomerDeliveryAddressItemDTO otherParty in customerDelivery.CustomerDeliveryAddressItemList!)
                {
                    if (!_customerValidationItemGroup.Validate(otherParty))
                    {
                        // Without FastValidate a failing line does not stop the loop, so messages
                        // are gathered for every remaining line and account.
                        if (_customerValidationItemGroup.FastValidate)
                            return batchDTO;
                    }
                }
            }
            // InternalSave reads HasErrorsOrCancelledWarnings from this returned DTO to decide
            // whether to write.
            return batchDTO;
        }
    }
}
