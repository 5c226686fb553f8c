using Sage.Accounting.EOM;
using Sage.Accounting.Exceptions;
using Sage.Accounting.PersistentObjects;
using Sage.Accounting.TaxModule;
using Sage.ObjectStore;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.SOP;
using Sage.Common.DataMember;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography;
using Prilelia.API.Common.Validation;
using Sage.Accounting.BusinessObjects;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.SalesOrder.Server.Validation.Detail
{
    //*****************************************************************
    //ItemLineTypeBaseValidator is used for validating objects that pertain to Items/Stock in Sage.
    // ItemLineTypeBaseValidator exposes few useful functions that are useful for setting TaxCode Nominal code  for any object of 
    // type AdditionalCharges, Free Text and Stock Items.
    //*****************************************************************
    public abstract class ItemLineTypeBaseValidator<T> : LineBaseValidator<T> where T : OrderFreeTextDTO
    {
        /// <summary>
        /// Set by property injection; both must be assigned before PopulateTaxCode or a
        /// confirmation lookup runs.
        /// </summary>
        public ISOPDAOBase SalesOrderSDAO { get; set; }
        public ITaxCodesAndTypesSDAO TaxAndTypeCodesSDAO { get; set; }

        //**************************************************************
        //PopulateTaxCode: Since database has its own tax code and tax code description.
        // Tax code and Tax code description can be set at a point only when Tax code is valid.This function 
        // is used perform validation of tax code and populate tax code and tax code description accordingly.
        //****************************************************************
        protected bool PopulateTaxCode(SOPOrderReturnLine sopLine, T copyFrom)
        {
            // return early if tax code was not set
            if (!copyFrom.TaxCodeShort.HasValue && string.IsNullOrWhiteSpace(copyFrom.TaxCode))
                return true;
            
            try
            {
                // try to retrieve valid tax code
                var taxCode = TaxAndTypeCodesSDAO.GetTaxCode(copyFrom);

                // if it is not, add message and stop validation
                if (taxCode == null)
                {
                    // The message names the short code when one was given, otherwise the name.
                    if (copyFrom.TaxCodeShort.HasValue)
                        MessageParameters = new string[] { copyFrom.TaxCodeShort.ToString() }.ToList();
                    else
                        MessageParameters = new string[] { copyFrom.TaxCode }.ToList();
                    this.AddMessage("InvalidDetailTaxCode", null);
                    return false;
                }
                
                // now that we have a valid tax code set both the tax code Sage object (used in line creation)
                // and the tax code DTO string values (used in the response)
                sopLine.TaxCode = taxCode;
                // The DTO is overwritten with the code and name found in Sage, so the response
                // shows both even if only one was sent.
                copyFrom.TaxCode = taxCode.Name;
                copyFrom.TaxCodeShort = taxCode.Code;
                return true;
            }
            catch (TaxCodeMismatchException)
            {
                // Raised when both a code and a name were given but do not belong together; both
                // are reported.
                MessageParameters = new string[] { copyFrom.TaxCodeShort.ToString(), copyFrom.TaxCode }.ToList();
                this.AddMessage("MissMatchDetailTaxNameAndCode", null);
            }
            return false;
        }

        //***************************************************************
        // Whenever a object of class OrderFreeTexrDTO is provided its as a only tuple of 
        // departmentID, CostCenterID and the account reference. This function handles aspects of populating the 
        // setting in the object while validating the same.
        //*****************************************************************
        protected bool SetNominalSpecification(T salesOrderLine, SOPOrderReturnLine sopLine)
        {
            //before verifying its validity.
            //This method splits the nominal code and sets the accountReference, CostCentre and Department in nominal accounts DTO.
            if (!SplitNominalCode(salesOrderLine.NominalAccountDTO))
                return false;

            //If the Nominal Code is nul it essentially mean the value has not been set. 
            //in such case we need to follow Sage rules which evaluates the default value 
            //of the above three fields - Account Ref, Cost Center and Department and sets the value.
            if (string.IsNullOrWhiteSpace(salesOrderLine.NominalAccountDTO.AccountReference))
                return true;

            // Null cost centre and department become empty so the comparisons below and the
            // specification factory get strings.
            if (salesOrderLine.NominalAccountDTO.CostCentre == null)
                salesOrderLine.NominalAccountDTO.CostCentre = string.Empty;

            if (salesOrderLine.NominalAccountDTO.Department == null)
                salesOrderLine.NominalAccountDTO.Department = string.Empty;


            var cacheSettings = sopLine.SOPLedger.Setting;
            var nominalCode = salesOrderLine.NominalAccountDTO;

            //Code to verify if the Master Sage account has setting of AmendNominalCode.
            //if not then the user cannot change the value of nominal code.
            if (!cacheSettings.AmendNominalCodes)
            {
                // When amending nominal codes is off, a supplied code must match the line's
                // current code exactly, otherwise the line is rejected.
                if (
                    (sopLine.NominalAccountRef ?? "") != (nominalCode.AccountReference ?? "")
                    ||
                    (sopLine.NominalCostCentre ?? "") != (nominalCode.CostCentre ?? "")
                    ||
                    (sopLine.NominalDepartment ?? "") != (nominalCode.Department ?? "")
                   )
                {
                    MessageParameters = new List<string>();
                    AddMessage("NominalSpecificationModificationNotAllowed", null);
                    return false;
                }
            }

            // An unchanged code keeps the existing specification and raises no warning.
            if (sopLine.NominalSpecification != null)
            {
                if ((sopLine.NominalAccountRef ?? "") == (nominalCode.AccountReference ?? ""))
                {
                    if ((sopLine.NominalCostCentre ?? "") == (nominalCode.CostCentre ?? ""))
                    {
                        if ((sopLine.NominalDepartment ?? "") == (nominalCode.Department ?? ""))
                        {
                            return true;
                        }
                    }
                }
            }
            //************************************************************
            //Nominal code Integration support - nominal specification is linked with one of the three nominal codes. 
            //For binding up a valid Sage knows edition of Account reference cost centre and departments is formed and persisted in the DB.
            //that edition has its own ID and that id is also persisted.So here we are looking up the edition DB to retrieve
            //the valid Id for the accountRef, cost center and department value we have provided. Sage chek attempts to search edition with valid active session.
            //This call throws a sage exception if the set of account ref/cost centre/department for which the id of the nominal 
            //specification we are trying to fetch does not exists in the database. All we need to do is just using the error message
            //from Sage and pass it to the upper layer.
            //************************************************************
            Sage.Accounting.Common.NominalSpecification nominalSpecification = Sage.Accounting.Common.NominalSpecificationFactory.Factory.CreateNew(nominalCode.AccountReference, nominalCode.CostCentre, nominalCode.Department);
            Application.AllowableWarnings.Add(sopLine, typeof(Ex20239Exception)); //Ledger accounts transaction thrown when overriding default value.
            sopLine.NominalSpecification = nominalSpecification;
            return true;
        }

        private bool SplitNominalCode(FinancialNominalAccountDTO dto, char seperator = '-')
        {
            if (string.IsNullOrWhiteSpace(dto.NominalCode))
                return true;

            string[] nominalspcific = dto.NominalCode.Split(seperator);
            // Exactly three parts are required, so "4000-10" or "4000-10-20-1" fail, and an
            // account code that contains a hyphen cannot be used here.
            if (nominalspcific.Count() != 3)
            {
                MessageParameters = new string[] { "Invalid nominal code value '" + dto.NominalCode+"'. Use 'Account Code-Cost Center-Department' format" }.ToList();
                AddMessage("Generic", null);
                return false;
            }
            dto.AccountReference = nominalspcific[0];
            dto.CostCentre = nominalspcific[1];
            dto.Department = nominalspcific[2];

            return true;
        }
    }
}
