/*
 * Sales order header data contracts. SalesOrderDTOBase holds the header fields, and SalesOrderDTO
 * adds a supply-from value and the order's detail lines. Each header sits in a list whose parent
 * is a SalesOrderBaseDTOBase container, which the header reaches through SalesOrderBaseDTO.
 * SalesOrderDTO in turn parents its own SalesOrderItemList, so the graph runs from container to
 * list to header to lines. Each link is kept by SetParent.
 */
#region

using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Server.Types;

#endregion

namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header {
#region SalesOrderDTO

/// <summary>
/// Adds detail lines to the inherited header fields and exposes them both by name and through the
/// Children property used by the base hierarchy.
/// </summary>
[DataContract]
public class SalesOrderDTO : SalesOrderDTOBase {
    /// <summary>
    /// Stays null until SalesOrderItemList is first read or assigned.
    /// </summary>
    private SalesOrderItemList _salesOrderItemList;

    private string _SupplyFrom;

    public SalesOrderDTO() {
    }

    /// <summary>
    /// Overrides the base property with a backing field of its own, so the value lives in this
    /// class.
    /// </summary>
    [DataMember]
    [DTOField("Supply From", 20)]
    public override string SupplyFrom {
        get { return this._SupplyFrom; }
        set { this._SupplyFrom = value; }
    }

    [DataMember]
    [DTOField("Sales Order Detail Lines", SpecialProperties.ExtendedProperty)]
    public SalesOrderItemList SalesOrderItemList {
        // The first read creates the list with this order as parent, so the getter never hands
        // back null and new lines are already linked to their header.
        get {
            if (this._salesOrderItemList == null)
                this._salesOrderItemList = new SalesOrderItemList(this);

            return this._salesOrderItemList;
        }
        // A list that is assigned, whether deserialized or built elsewhere, is linked back to this
        // header; the value must not be null, since SetParent is called on it.
        set {
            this._salesOrderItemList = value;
            this._salesOrderItemList.SetParent(this);
        }
    }

    /// <summary>
    /// Reading this forces the line list to be created. The empty setter means assigning Children
    /// has no effect, so replace lines through SalesOrderItemList.
    /// </summary>
    public override IChildrenList Children {
        get { return this.SalesOrderItemList; }
        set { }
    }
}

#endregion

#region SalesOrderDTOBase

/// <summary>
/// The status flags are nullable, so an unset state stays distinct from false.
/// </summary>
[DataContract]
public class SalesOrderDTOBase : OrderDTO {
    private string _Allocated;
    private string _Cancelled;
    private string _Despatched;
    private bool _GeneratePO;

    private string _Invoiced;

    private bool _IsDeliveryAddressPopulatedFromCustomerDeliveryAddresses;

    private string _Name;

    private string _OrderDiscountSurchargeType;

    private string _OrderPriority;

    private string _PaymentMethod;

    private string _PaymentReference;

    /// <summary>
    /// Null means no payment amount was given, which is not the same as a zero payment.
    /// </summary>
    private System.Nullable<decimal> _Payment;

    private string _PaymentWithOrder;

    private string _FullPayment;

    private string _RecordPaymentWithOrder;

    private string _DocumentPrintStatus;

    private System.Nullable<bool> _ReadyForAlloc;

    private System.Nullable<bool> _ReadyForDespatch;

    private System.Nullable<bool> _ReadyForInvoice;

    private string _ReturnsSalesOrderNo;

    private System.Nullable<DateTime> _PromiseDeliveryDate;

    private string _UseInvoiceAddress;

    // Member variables
    private string _AccountType;

    private string _AccountDocumentNo;

    public SalesOrderDTOBase() {
    }

    [DataMember]
    [DTOField("Promised delivery date")]
    public System.Nullable<DateTime> PromiseDeliveryDate {
        get { return this._PromiseDeliveryDate; }
        set { this._PromiseDeliveryDate = value; }
    }

    [DataMember]
    [DTOField("Account Type")]
    public string AccountType {
        get { return this._AccountType; }
        set { this._AccountType = value; }
    }

    [DataMember]
    [DTOField("Use Invoice Address(Y/N)", Length = 1)]
    public string UseInvoiceAddress {
        get { return this._UseInvoiceAddress; }
        set { this._UseInvoiceAddress = value; }
    }

    /// <summary>
    /// Walks up to the container that owns this header's list. ParentList must be set and its
    /// Parent must be a SalesOrderBaseDTOBase, otherwise the access throws.
    /// </summary>
    [IgnoreDataMember]
    public SalesOrderBaseDTOBase SalesOrderBaseDTO => (SalesOrderBaseDTOBase)this.ParentList.Parent;

    /// <summary>
    /// This and the following status values through Cancelled are flagged ReadOnly in their
    /// DTOField metadata. The Ready flags are nullable booleans, while the matching outcome fields
    /// are strings.
    /// </summary>
    [DataMember]
    [DTOField("Ready For Allocation", SpecialProperties.ReadOnly)]
    public System.Nullable<bool> ReadyForAlloc {
        get { return this._ReadyForAlloc; }
        set { this._ReadyForAlloc = value; }
    }

    [DataMember]
    [DTOField("Allocated", SpecialProperties.ReadOnly)]
    public string Allocated {
        get { return this._Allocated; }
        set { this._Allocated = value; }
    }

    [DataMember]
    [DTOField("Ready For Despatch", SpecialProperties.ReadOnly)]
    public System.Nullable<bool> ReadyForDespatch {
        get { return this._ReadyForDespatch; }
        set { this._ReadyForDespatch = value; }
    }

    [DataMember]
    [DTOField("Despatched", SpecialProperties.ReadOnly)]
    public string Despatched {
        get { return this._Despatched; }
        set { this._Despatched = value; }
    }

    [DataMember]
    [DTOField("Ready For Invoice", SpecialProperties.ReadOnly)]
    public System.Nullable<bool> ReadyForInvoice {
        get { return this._ReadyForInvoice; }
        set { this._ReadyForInvoice = value; }
    }

    [DataMember]
    [DTOField("Invoiced", SpecialProperties.ReadOnly)]
    public string Invoiced {
        get { return this._Invoiced; }
        set { this._Invoiced = value; }
    }

    [DataMember]
    [DTOField("Cancelled", SpecialProperties.ReadOnly)]
    public string Cancelled {
        get { return this._Cancelled; }
        set { this._Cancelled = value; }
    }

    [DataMember]
    [DTOField("Discount or Surcharge Type", 10)]
    public string OrderDiscountSurchargeType {
        get { return this._OrderDiscountSurchargeType; }
        set { this._OrderDiscountSurchargeType = value; }
    }

    [DataMember]
    [DTOField("Order taken by", 60)]
    public string Name {
        get { return this._Name; }
        set { this._Name = value; }
    }

    [DataMember]
    [DTOField("Order Priority", 1)]
    public string OrderPriority {
        get { return this._OrderPriority; }
        set { this._OrderPriority = value; }
    }

    /// <summary>
    /// Serialized, but unlike its neighbours it carries no DTOField attribute, so it has no field
    /// label metadata.
    /// </summary>
    [DataMember]
    public string DocumentPrintStatus {
        get { return this._DocumentPrintStatus; }
        set { this._DocumentPrintStatus = value; }
    }

    /// <summary>
    /// This and the next two payment switches are strings whose labels ask for Y or N, not
    /// booleans.
    /// </summary>
    [DataMember]
    [DTOField("Payment With Order(Y/N)?", 1)]
    public string RecordPaymentWithOrder {
        get { return this._RecordPaymentWithOrder; }
        set { this._RecordPaymentWithOrder = value; }
    }

    [DataMember]
    [DTOField("Full Payment(Y/N)?", 1)]
    public string FullPayment {
        get { return this._FullPayment; }
        set { this._FullPayment = value; }
    }

    [DataMember]
    [DTOField("Invoice payment with order immediately(Y/N)?", 1)]
    public string PaymentWithOrder {
        get { return this._PaymentWithOrder; }
        set { this._PaymentWithOrder = value; }
    }

    [DataMember]
    [DTOField("Payment")]
    public System.Nullable<decimal> Payment {
        get { return this._Payment; }
        set { this._Payment = value; }
    }

    [DataMember]
    [DTOField("Payment Reference", 20)]
    public string PaymentReference {
        get { return this._PaymentReference; }
        set { this._PaymentReference = value; }
    }

    [DataMember]
    [DTOField("Method")]
    public string PaymentMethod {
        get { return this._PaymentMethod; }
        set { this._PaymentMethod = value; }
    }

    /// <summary>
    /// Overrides the base document number, which is labelled here as the order number.
    /// </summary>
    [DataMember]
    [DTOField("Order Number", 30)]
    public override string AccountDocumentNo {
        get { return this._AccountDocumentNo; }
        set { this._AccountDocumentNo = value; }
    }

    /// <summary>
    /// Marked ReadOnly, with Length given as a named argument rather than by position.
    /// </summary>
    [DataMember]
    [DTOField("Sales Order Number (Header)", Length = 30, SpecialProperties = SpecialProperties.ReadOnly)]
    public string ReturnsSalesOrderNo {
        get { return this._ReturnsSalesOrderNo; }
        set { this._ReturnsSalesOrderNo = value; }
    }

    /// <summary>
    /// Serialized without DTOField metadata; it is a plain flag with no logic attached here.
    /// </summary>
    [DataMember]
    public bool IsDeliveryAddressPopulatedFromCustomerDeliveryAddresses {
        get { return this._IsDeliveryAddressPopulatedFromCustomerDeliveryAddresses; }
        set { this._IsDeliveryAddressPopulatedFromCustomerDeliveryAddresses = value; }
    }


    /// <summary>
    /// Has DTOField but no DataMember, so DataContractSerializer leaves it out of this DataContract
    /// type, while the DTOField metadata still describes it.
    /// </summary>
    [DTOField("Generate POs")]
    public bool GeneratePO {
        get { return this._GeneratePO; }
        set { this._GeneratePO = value; }
    }
}

#endregion
}
