/*
 * Reads Sage cash book bank accounts through a new Banks collection for each call, either mapping
 * every bank into a flat BankDTO list or filtering by reference to return a single Sage Bank
 * object.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using static Sage.Accounting.Application;
using Sage.Accounting.CashBook;

namespace Prilelia.Sage200.Finance.Server
{
    public class BankSDAO: SageDAOBase, IBankSDAO
    {
        public BankSDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate) { }

        public List<BankDTO> GetBanks()
        {
            Banks banks = BanksFactory.Factory.CreateNew();
            var list = new List<BankDTO>();
            foreach (Bank bank in banks)
            {
                // Id comes from the bank's Reference and Name from BankName, while Description
                // takes the Sage Name; account number, type and currency name are read from the
                // linked BankAccount.
                var BankDTO = new BankDTO { 
                    Id = bank.Reference,
                    Name = bank.BankName,
                    Description = bank.Name,
                    AccountNumber = bank.BankAccount.BankAccountNumber,
                    AccountType = bank.BankAccount.BankAccountTypeDescription,
                    Currency = bank.BankAccount.Currency.Name,
                    SortCode = bank.SortCode
                };
                list.Add(BankDTO);
            }
            
            return list;
        }
        public Bank GetBank(string bankCode)
        {
            Banks banks = BanksFactory.Factory.CreateNew();
            // Filters on the Reference field, so bankCode is matched against the same value that
            // GetBanks exposes as Id.
            banks.Query.Filters.Add(new Sage.ObjectStore.Filter("Reference", bankCode));
            banks.Find();
            // With no match First is null and the caller gets null rather than an exception.
            if(banks.First != null)
                return banks.First;
            return null;
        }
    }
}
