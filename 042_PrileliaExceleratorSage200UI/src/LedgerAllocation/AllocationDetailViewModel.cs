/*
 * Holds one allocation grid line as bindable properties. Every setter hands the new value, its
 * backing field and the property's own name to the base class's SetPropertyValue, and no property
 * does anything beyond that. The parameterless constructor leaves every field at its default; the
 * other one fills the line from a caller's data.
 */
using System;
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.Sage200.UI.LedgerAllocation
{
    /// <summary>
    /// One ledger line in an allocation grid (the base of LedgerAllocationDetailViewModel). A
    /// credit line holds its AllocateAmount as a negative value, while OutstandingAmount stays
    /// positive.
    /// </summary>
    public class AllocationDetailViewModel : BaseViewModel
    {
        private string _invoiceNumber;
        private float _allocateAmount;
        private float _outstandingAmount;
        private string _reference;
        private DateTime _dueDate;
        private DateTime _invoiceDate;
        private string _instrumentType;
        private bool _isCreditLine;
        private float _discount;

        /// <summary>
        /// Strings stay null, amounts zero and both dates DateTime.MinValue until each property is
        /// set.
        /// </summary>
        public AllocationDetailViewModel()
        {
        }

        /// <summary>IsCreditLine and Discount keep their defaults of false and zero.</summary>
        public AllocationDetailViewModel(string invNo, float allocatAmt, string refer, DateTime duedate,
            DateTime invoicedate, string type, float outstandingAmt)
        {
            // The values go through the properties rather than the fields, so each one passes
            // SetPropertyValue just as a later edit would.
            InvoiceNumber = invNo;
            // AllocateAmount is virtual and is set before OutstandingAmount. A subclass override
            // running from this constructor therefore still sees OutstandingAmount as zero, and
            // the subclass's own constructor body has not run yet.
            AllocateAmount = allocatAmt;
            OutstandingAmount = outstandingAmt;
            Reference = refer;
            DueDate = duedate;
            InvoiceDate = invoicedate;
            InstrumentType = type;
        }

        public string InvoiceNumber
        {
            get => _invoiceNumber;
            set => SetPropertyValue(value, ref _invoiceNumber, nameof(InvoiceNumber));
        }

        /// <summary>
        /// This is the only virtual member, so a derived line can add its own handling when the
        /// amount to allocate changes. That includes the constructor's assignment.
        /// </summary>
        public virtual float AllocateAmount
        {
            get => _allocateAmount;
            set => SetPropertyValue(value, ref _allocateAmount, nameof(AllocateAmount));
        }

        public float OutstandingAmount
        {
            get => _outstandingAmount;
            set => SetPropertyValue(value, ref _outstandingAmount, nameof(OutstandingAmount));
        }

        public string Reference
        {
            get => _reference;
            set => SetPropertyValue(value, ref _reference, nameof(Reference));
        }

        public DateTime DueDate
        {
            get => _dueDate;
            set => SetPropertyValue(value, ref _dueDate, nameof(DueDate));
        }

        public DateTime InvoiceDate
        {
            get => _invoiceDate;
            set => SetPropertyValue(value, ref _invoiceDate, nameof(InvoiceDate));
        }

        public string InstrumentType
        {
            get => _instrumentType;
            set => SetPropertyValue(value, ref _instrumentType, nameof(InstrumentType));
        }

        public bool IsCreditLine
        {
            get => _isCreditLine;
            set => SetPropertyValue(value, ref _isCreditLine, nameof(IsCreditLine));
        }

        public float Discount
        {
            get => _discount;
            set => SetPropertyValue(value, ref _discount, nameof(Discount));
        }
    }
}
