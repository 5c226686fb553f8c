/*
 * View model for the order-details delete browse. The constructor copies the order's document
 * number, account and account name into header properties and labels the OK button "Delete". Its
 * properties are backed by fields set through SetPropertyValue. SetTotalSelected turns a selection
 * count into a message and marks the view valid only when at least one line is selected.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Wpf.ViewModels;
using System;
using Autofac.Events;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    public class OrderDetailsBrowseVM<TDetail> : BasicBrowseViewModel
        where TDetail : OrderDetailBaseDTO
    {
        public OrderDetailsBrowseVM(OrderDTO orderDTO,
            IBrowseService browseService, IEventPublisher eventPublisher)
            : base(browseService, eventPublisher)
        {
            // Set before the argument checks; a throw below abandons the object anyway.
            OKButtonCaption = "Delete";

            if (orderDTO == null) throw new ArgumentNullException(nameof(orderDTO));

            // All three order fields must be non-null; a missing one fails construction with
            // ArgumentNullException naming that property, e.g. "DocumentNo".
            DocumentNo = orderDTO.DocumentNo ?? throw new ArgumentNullException(nameof(orderDTO.DocumentNo));
            AccountNo = orderDTO.Account ?? throw new ArgumentNullException(nameof(orderDTO.Account));
            AccountName = orderDTO.AccountName ?? throw new ArgumentNullException(nameof(orderDTO.AccountName));
        }

        #region Observable Properties

        private string _documentNo;

        public string DocumentNo
        {
            get { return _documentNo; }
            set { SetPropertyValue(value, ref _documentNo); }
        }

        /// <summary>
        /// None of the prompt properties are assigned in this class, so they start out null.
        /// </summary>
        private string _documentNoPrompt;

        public string DocumentNoPrompt
        {
            get { return _documentNoPrompt; }
            set { SetPropertyValue(value, ref _documentNoPrompt); }
        }

        private string _accountName;

        public string AccountName
        {
            get { return _accountName; }
            set { SetPropertyValue(value, ref _accountName); }
        }

        private string _accountNamePrompt;

        public string AccountNamePrompt
        {
            get { return _accountNamePrompt; }
            set { SetPropertyValue(value, ref _accountNamePrompt); }
        }

        private string _accountNo;

        public string AccountNo
        {
            get { return _accountNo; }
            set { SetPropertyValue(value, ref _accountNo); }
        }

        private string _accountNoPrompt;

        public string AccountNoPrompt
        {
            get { return _accountNoPrompt; }
            set { SetPropertyValue(value, ref _accountNoPrompt); }
        }

        private string _numberOfItemsSelected;

        public string NumberOfItemsSelected
        {
            get { return _numberOfItemsSelected; }
            set { SetPropertyValue(value, ref _numberOfItemsSelected); }
        }

        private ObservableItemsCollection<TDetail> _itemsList;

        public ObservableItemsCollection<TDetail> ItemsList
        {
            get { return _itemsList; }
            // Only this class can replace the list.
            private set { SetPropertyValue(value, ref _itemsList); }
        }

        #endregion Observable Properties

        private void SetTotalSelected(int totalSelected)
        {
            // For example, 3 gives "Number of selected price list item(s) : 3" with IsValid true,
            // and 0 gives IsValid false.
            NumberOfItemsSelected = $"Number of selected price list item(s) : {totalSelected}";
            IsValid = totalSelected > 0;
            // Prompts the OK command to re-check whether it can execute now that IsValid may have
            // changed.
            OKCommand.RaiseCanExecuteChanged();
        }
    }
}
