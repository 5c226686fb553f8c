// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.Exceptions - the exception
// and warning types the project catches; the stand-in raises them where the SDK would.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Sage.Accounting.Exceptions
{
    /// <summary>The base of every exception and warning the accounting objects raise.</summary>
    [Serializable]
    public partial class SageAccountingException : Exception
    {
        public SageAccountingException() { }
        public SageAccountingException(string message) : base(message) { }
        public SageAccountingException(string message, Exception inner) : base(message, inner) { }

        /// <summary>The SDK's number of the exception (the digits of an ExNNNNN exception's name).</summary>
        public virtual int Number => int.TryParse(new string(GetType().Name.Where(char.IsDigit).ToArray()), out var n) ? n : 0;
    }

    [Serializable] public partial class Ex10003Exception : SageAccountingException { public Ex10003Exception() { } public Ex10003Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex10179Exception : SageAccountingException { public Ex10179Exception() { } public Ex10179Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex10279Exception : SageAccountingException { public Ex10279Exception() { } public Ex10279Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex10280Exception : SageAccountingException { public Ex10280Exception() { } public Ex10280Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex10437Exception : SageAccountingException { public Ex10437Exception() { } public Ex10437Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex10440Exception : SageAccountingException { public Ex10440Exception() { } public Ex10440Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex10484Exception : SageAccountingException { public Ex10484Exception() { } public Ex10484Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex10652Exception : SageAccountingException { public Ex10652Exception() { } public Ex10652Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20235Exception : SageAccountingException { public Ex20235Exception() { } public Ex20235Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20237Exception : SageAccountingException { public Ex20237Exception() { } public Ex20237Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20239Exception : SageAccountingException { public Ex20239Exception() { } public Ex20239Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20242Exception : SageAccountingException { public Ex20242Exception() { } public Ex20242Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20284Exception : SageAccountingException { public Ex20284Exception() { } public Ex20284Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20293Exception : SageAccountingException { public Ex20293Exception() { } public Ex20293Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20301Exception : SageAccountingException { public Ex20301Exception() { } public Ex20301Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20319Exception : SageAccountingException { public Ex20319Exception() { } public Ex20319Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20320Exception : SageAccountingException { public Ex20320Exception() { } public Ex20320Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20337Exception : SageAccountingException { public Ex20337Exception() { } public Ex20337Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20355Exception : SageAccountingException { public Ex20355Exception() { } public Ex20355Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20356Exception : SageAccountingException { public Ex20356Exception() { } public Ex20356Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20378Exception : SageAccountingException { public Ex20378Exception() { } public Ex20378Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20380Exception : SageAccountingException { public Ex20380Exception() { } public Ex20380Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20469Exception : SageAccountingException { public Ex20469Exception() { } public Ex20469Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20470Exception : SageAccountingException { public Ex20470Exception() { } public Ex20470Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20471Exception : SageAccountingException { public Ex20471Exception() { } public Ex20471Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20473Exception : SageAccountingException { public Ex20473Exception() { } public Ex20473Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20475Exception : SageAccountingException { public Ex20475Exception() { } public Ex20475Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20499Exception : SageAccountingException { public Ex20499Exception() { } public Ex20499Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20503Exception : SageAccountingException { public Ex20503Exception() { } public Ex20503Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20574Exception : SageAccountingException { public Ex20574Exception() { } public Ex20574Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20581Exception : SageAccountingException { public Ex20581Exception() { } public Ex20581Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20591Exception : SageAccountingException { public Ex20591Exception() { } public Ex20591Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20610Exception : SageAccountingException { public Ex20610Exception() { } public Ex20610Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20612Exception : SageAccountingException { public Ex20612Exception() { } public Ex20612Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20701Exception : SageAccountingException { public Ex20701Exception() { } public Ex20701Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20702Exception : SageAccountingException { public Ex20702Exception() { } public Ex20702Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20718Exception : SageAccountingException { public Ex20718Exception() { } public Ex20718Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20719Exception : SageAccountingException { public Ex20719Exception() { } public Ex20719Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20721Exception : SageAccountingException { public Ex20721Exception() { } public Ex20721Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20750Exception : SageAccountingException { public Ex20750Exception() { } public Ex20750Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20794Exception : SageAccountingException { public Ex20794Exception() { } public Ex20794Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20814Exception : SageAccountingException { public Ex20814Exception() { } public Ex20814Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex20934Exception : SageAccountingException { public Ex20934Exception() { } public Ex20934Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex21097Exception : SageAccountingException { public Ex21097Exception() { } public Ex21097Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex21098Exception : SageAccountingException { public Ex21098Exception() { } public Ex21098Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex21178Exception : SageAccountingException { public Ex21178Exception() { } public Ex21178Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex21350Exception : SageAccountingException { public Ex21350Exception() { } public Ex21350Exception(string message) : base(message) { } }
    [Serializable] public partial class Ex21369Exception : SageAccountingException { public Ex21369Exception() { } public Ex21369Exception(string message) : base(message) { } }
    [Serializable] public partial class CannotRemoveItemWithNonZeroStockLevelException : SageAccountingException { public CannotRemoveItemWithNonZeroStockLevelException() { } public CannotRemoveItemWithNonZeroStockLevelException(string message) : base(message) { } }
    [Serializable] public partial class ConfirmPreferredSupplierException : SageAccountingException { public ConfirmPreferredSupplierException() { } public ConfirmPreferredSupplierException(string message) : base(message) { } }
    [Serializable] public partial class CustomerAlreadyBelongsToPriceGroupException : SageAccountingException { public CustomerAlreadyBelongsToPriceGroupException() { } public CustomerAlreadyBelongsToPriceGroupException(string message) : base(message) { } }
    [Serializable] public partial class CustomerHasExceededCreditLimitException : SageAccountingException { public CustomerHasExceededCreditLimitException() { } public CustomerHasExceededCreditLimitException(string message) : base(message) { } }
    [Serializable] public partial class CustomerOnHoldException : SageAccountingException { public CustomerOnHoldException() { } public CustomerOnHoldException(string message) : base(message) { } }
    [Serializable] public partial class DuplicateKeyException : SageAccountingException { public DuplicateKeyException() { } public DuplicateKeyException(string message) : base(message) { } }
    [Serializable] public partial class DeleteLastSupplierException : SageAccountingException { public DeleteLastSupplierException() { } public DeleteLastSupplierException(string message) : base(message) { } }
    [Serializable] public partial class DeleteSupplierException : SageAccountingException { public DeleteSupplierException() { } public DeleteSupplierException(string message) : base(message) { } }
    [Serializable] public partial class DeliveryDateIsEarlierThanOrderDateException : SageAccountingException { public DeliveryDateIsEarlierThanOrderDateException() { } public DeliveryDateIsEarlierThanOrderDateException(string message) : base(message) { } }
    [Serializable] public partial class DeliveryDateIsInThePastException : SageAccountingException { public DeliveryDateIsInThePastException() { } public DeliveryDateIsInThePastException(string message) : base(message) { } }
    [Serializable] public partial class IdenticalCreditDebitCodesException : SageAccountingException { public IdenticalCreditDebitCodesException() { } public IdenticalCreditDebitCodesException(string message) : base(message) { } }
    [Serializable] public partial class InsufficientFreeStockDUPEException : SageAccountingException { public InsufficientFreeStockDUPEException() { } public InsufficientFreeStockDUPEException(string message) : base(message) { } }
    [Serializable] public partial class InsufficientFreeStockException : SageAccountingException { public InsufficientFreeStockException() { } public InsufficientFreeStockException(string message) : base(message) { } }
    [Serializable] public partial class LandedCostsInfoWillBeLostException : SageAccountingException { public LandedCostsInfoWillBeLostException() { } public LandedCostsInfoWillBeLostException(string message) : base(message) { } }
    [Serializable] public partial class LineHasAllocatedStockException : SageAccountingException { public LineHasAllocatedStockException() { } public LineHasAllocatedStockException(string message) : base(message) { } }
    [Serializable] public partial class LineHasBeenFullyDespatchedException : SageAccountingException { public LineHasBeenFullyDespatchedException() { } public LineHasBeenFullyDespatchedException(string message) : base(message) { } }
    [Serializable] public partial class LineHasBeenFullyReceivedException : SageAccountingException { public LineHasBeenFullyReceivedException() { } public LineHasBeenFullyReceivedException(string message) : base(message) { } }
    [Serializable] public partial class LineHasBeenPartiallyDespatchedException : SageAccountingException { public LineHasBeenPartiallyDespatchedException() { } public LineHasBeenPartiallyDespatchedException(string message) : base(message) { } }
    [Serializable] public partial class LineHasBeenPartiallyReceivedException : SageAccountingException { public LineHasBeenPartiallyReceivedException() { } public LineHasBeenPartiallyReceivedException(string message) : base(message) { } }
    [Serializable] public partial class MultipleObjectUpdateException : SageAccountingException { public MultipleObjectUpdateException() { } public MultipleObjectUpdateException(string message) : base(message) { } public List<Exception> InnerExceptions { get; } = new List<Exception>(); }
    [Serializable] public partial class NonZeroStockLevelException : SageAccountingException { public NonZeroStockLevelException() { } public NonZeroStockLevelException(string message) : base(message) { } }
    [Serializable] public partial class OrderHasAssociatedFullPaymentException : SageAccountingException { public OrderHasAssociatedFullPaymentException() { } public OrderHasAssociatedFullPaymentException(string message) : base(message) { } }
    [Serializable] public partial class PreferredSupplierDeletedException : SageAccountingException { public PreferredSupplierDeletedException() { } public PreferredSupplierDeletedException(string message) : base(message) { } }
    [Serializable] public partial class PriceAndDiscountHaveManualValuesException : SageAccountingException { public PriceAndDiscountHaveManualValuesException() { } public PriceAndDiscountHaveManualValuesException(string message) : base(message) { } }
    [Serializable] public partial class PriceStructureStockItemFreeOfChargeException : SageAccountingException { public PriceStructureStockItemFreeOfChargeException() { } public PriceStructureStockItemFreeOfChargeException(string message) : base(message) { } }
    [Serializable] public partial class ProductGroupChangedException : SageAccountingException { public ProductGroupChangedException() { } public ProductGroupChangedException(string message) : base(message) { } }
    [Serializable] public partial class SageUOMConverterException : SageAccountingException { public SageUOMConverterException() { } public SageUOMConverterException(string message) : base(message) { } }
    [Serializable] public partial class StockItemHasNoLocationException : SageAccountingException { public StockItemHasNoLocationException() { } public StockItemHasNoLocationException(string message) : base(message) { } }
    [Serializable] public partial class StockItemHoldingBelowMinimumLevelException : SageAccountingException { public StockItemHoldingBelowMinimumLevelException() { } public StockItemHoldingBelowMinimumLevelException(string message) : base(message) { } }
    [Serializable] public partial class StockItemHoldingBelowReorderLevelException : SageAccountingException { public StockItemHoldingBelowReorderLevelException() { } public StockItemHoldingBelowReorderLevelException(string message) : base(message) { } }
    [Serializable] public partial class StockItemHoldingExceedsMaximumException : SageAccountingException { public StockItemHoldingExceedsMaximumException() { } public StockItemHoldingExceedsMaximumException(string message) : base(message) { } }
    [Serializable] public partial class StockItemHoldingInsufficientException : SageAccountingException { public StockItemHoldingInsufficientException() { } public StockItemHoldingInsufficientException(string message) : base(message) { } }
    [Serializable] public partial class StockLevelBelowZeroException : SageAccountingException { public StockLevelBelowZeroException() { } public StockLevelBelowZeroException(string message) : base(message) { } }
    [Serializable] public partial class SupplierHasOutstandingOrdersException : SageAccountingException { public SupplierHasOutstandingOrdersException() { } public SupplierHasOutstandingOrdersException(string message) : base(message) { } }
}

namespace Sage.Accounting.Exceptions.Common
{
    [Serializable] public partial class AnalysisCodeValueDoesNotExistException : SageAccountingException { public AnalysisCodeValueDoesNotExistException() { } public AnalysisCodeValueDoesNotExistException(string message) : base(message) { } }
    [Serializable] public partial class PropertyIsMandatoryException : SageAccountingException { public PropertyIsMandatoryException() { } public PropertyIsMandatoryException(string message) : base(message) { } }
}
