/*
 * An immutable holder for an account, an optional cash amount and a list of allocation details of
 * type TDetail. All three are set once in the constructor. Allocations returns the same list
 * instance that was passed in, so changes made through either reference show in both.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.Sage200.Finance.ViewModels.Allocation
{
    public class LedgerAllocationViewModel<TDetail> : BaseViewModel where TDetail : AllocationDetailDTO
    {
        /// <summary>
        /// Nullable, so a view model can be built with no cash amount.
        /// </summary>
        private Decimal? _cashAmount;
        private string _account;
		private List<TDetail> _allocations;
        public LedgerAllocationViewModel(string account, Decimal? cashAmount, List<TDetail> allocations)
        {
            _account = account;
            _allocations = allocations;
            _cashAmount = cashAmount;
        }

        public Decimal? CashAmount => _cashAmount;

        public string Account => _account;

        public List<TDetail> Allocations => _allocations;

    }
}
