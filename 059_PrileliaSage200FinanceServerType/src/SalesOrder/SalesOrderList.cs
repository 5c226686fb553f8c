#region

using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Types;

#endregion

namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder {
/// <summary>
///     Business list of Sales Order Entry DTO objects
/// </summary>
[CollectionDataContract]
public class SalesOrderList : BusinessListBase<SalesOrderDTO> {
    // Constructors
    protected SalesOrderList() {
    }

    /// <summary>
    /// Each typed list is bound to its matching header type, so children can reach the header
    /// through the list.
    /// </summary>
    public SalesOrderList(SalesOrderBaseDTO parent) {
        SetParent(parent);
    }
}

/// <summary>
///     Business list of Quotation DTO objects
/// </summary>
[CollectionDataContract]
public class QuotationsList : BusinessListBase<QuotationDTO> {
    // Constructors
    protected QuotationsList() {
    }

    /// <summary>
    /// Same parent binding as SalesOrderList, but for quotation headers.
    /// </summary>
    public QuotationsList(QuotationBaseDTO parent) {
        SetParent(parent);
    }
}

/// <summary>
///     Business list of Return DTO objects
/// </summary>
[CollectionDataContract]
public class ReturnsList : BusinessListBase<ReturnDTO> {
    // Constructors
    protected ReturnsList() {
    }

    /// <summary>
    /// Same parent binding, for return headers.
    /// </summary>
    public ReturnsList(ReturnBaseDTO parent) {
        SetParent(parent);
    }
}

/// <summary>
///     Business list of Invoice DTO objects
/// </summary>
[CollectionDataContract]
public class InvoicesList : BusinessListBase<InvoiceDTO> {
    // Constructors
    protected InvoicesList() {
    }

    /// <summary>
    /// Same parent binding, for invoice headers.
    /// </summary>
    public InvoicesList(InvoiceBaseDTO parent) {
        SetParent(parent);
    }
}

#region QuotationBaseDTO

/// <summary>
///     DTO for Quotations
/// </summary>
[DataContract]
public class QuotationBaseDTO : SalesOrderBaseDTOBase {
    private QuotationsList _quotationsList;

    #region Accessors

    /// <summary>
    ///     Returns the list of Quotation DTOs.
    /// </summary>
    [DataMember]
    [DTOField("Quotations", SpecialProperties.ExtendedProperty)]
    public QuotationsList QuotationsList {
        get {
            // Created on first read with this header as parent, so the getter never returns null.
            if (this._quotationsList == null)
                this._quotationsList = new QuotationsList(this);

            return this._quotationsList;
        }

        set {
            // Assigning null throws on SetParent; the parent is re-pointed to this header.
            this._quotationsList = value;
            this._quotationsList.SetParent(this);
        }
    }
    #endregion

    #region IChildrenList implementation

    /// <summary>
    ///     Returns the child object as IChildrenList
    /// </summary>
    public override IChildrenList Children {
        // The shared children contract is read from QuotationsList; the setter below ignores its
        // value.
        get => this.QuotationsList;
        set {
        }
    }
    #endregion

    #region Constructors

    public QuotationBaseDTO() {
    }
    #endregion
}
#endregion

#region ReturnBaseDTO

/// <summary>
///     DTO for Returns
/// </summary>
[DataContract]
public class ReturnBaseDTO : SalesOrderBaseDTOBase {
    private ReturnsList _ReturnsList;

    #region Accessors

    /// <summary>
    ///     Returns the list of Returns DTOs.
    /// </summary>
    [DataMember]
    [DTOField("Returns", SpecialProperties.ExtendedProperty)]
    public ReturnsList ReturnsList {
        get {
            // Created on first read, bound to this header.
            if (this._ReturnsList == null)
                this._ReturnsList = new ReturnsList(this);

            return this._ReturnsList;
        }

        set {
            // Assigning null throws on SetParent.
            this._ReturnsList = value;
            this._ReturnsList.SetParent(this);
        }
    }
    #endregion

    #region IChildrenList implementation

    /// <summary>
    ///     Returns the child object as IChildrenList
    /// </summary>
    public override IChildrenList Children {
        get => this.ReturnsList;
        set {
        }
    }
    #endregion

    #region Constructors

    public ReturnBaseDTO() {
    }
    #endregion
}
#endregion

#region SalesOrderBaseDTOBase

/// <summary>
///     DTO for Sales Order Entry
/// </summary>
[DataContract]
public class SalesOrderBaseDTOBase : ExtendedMainBusinessDTO, IOrderBaseDTO {
/// <summary>
/// Not a DataMember, so it is set on the server side only and is lost when the object crosses the
/// wire.
/// </summary>
private bool _DeleteAllMissingLines;

    // Member variables
    private string _OrderTypeDesc;

    // Member variables
    private string _Timings;

    private bool _UseDefaultWarehouse;

#region Constructors

public SalesOrderBaseDTOBase() {
    // Every header starts labelled "Order", including quotations, returns and invoices, unless a
    // caller changes it.
    this.OrderTypeDesc = "Order";
}
#endregion

#region Properties

[DataMember]
public string Timings {
    get { return this._Timings; }
    set { this._Timings = value; }
}

[DataMember]
public bool UseDefaultWarehouse {
    get { return this._UseDefaultWarehouse; }
    set { this._UseDefaultWarehouse = value; }
}
#endregion

#region IBusinessDataDTO implementation

/// <summary>
/// Like OrderTypeDesc, this is not serialized.
/// </summary>
public bool DeleteAllMissingLines {
    get => this._DeleteAllMissingLines;
    set => this._DeleteAllMissingLines = value;
}

#endregion

public string OrderTypeDesc {
    get => this._OrderTypeDesc;
    set => this._OrderTypeDesc = value;
}
}
#endregion

#region SalesOrderBaseDTO

/// <summary>
///     SalesOrderBaseDto holding the list of Sales Orders
/// </summary>
[DataContract]
public class SalesOrderBaseDTO : SalesOrderBaseDTOBase {
private SalesOrderList _salesOrderList;

#region Accessors

/// <summary>
///     Returns the list of SalesOrderEntry DTOs.
/// </summary>
[DataMember]
[DTOField("Sales Orders", SpecialProperties.ExtendedProperty)]
public SalesOrderList SalesOrderList {
    get {
        // Created on first read with this header as parent.
        if (this._salesOrderList == null)
            this._salesOrderList = new SalesOrderList(this);

        return this._salesOrderList;
    }

    set {
        // Assigning null throws on SetParent.
        this._salesOrderList = value;
        this._salesOrderList.SetParent(this);
    }
}
#endregion

#region IChildrenList implementation

/// <summary>
///     Returns the child object as IChildrenList
/// </summary>
public override IChildrenList Children {
    // Children reads through SalesOrderList, so it also creates the list if absent; the setter
    // ignores its value.
    get => this.SalesOrderList;
    set {
    }
}
#endregion

#region Constructors

public SalesOrderBaseDTO() {
}
#endregion
}
#endregion

#region InvoiceBaseDTO

/// <summary>
///     DTO for Invoices
/// </summary>
[DataContract]
public class InvoiceBaseDTO : SalesOrderBaseDTOBase {
#region Member variables

private InvoicesList _InvoicesList;
#endregion

#region Properties

/// <summary>
///     Returns the list of Invoice DTOs.
/// </summary>
[DataMember]
[DTOField("Invoices", SpecialProperties.ExtendedProperty)]
public InvoicesList InvoicesList {
    get {
        // Created on first read, bound to this header.
        if (this._InvoicesList == null)
            this._InvoicesList = new InvoicesList(this);

        return this._InvoicesList;
    }

    set {
        // Assigning null throws on SetParent.
        this._InvoicesList = value;
        this._InvoicesList.SetParent(this);
    }
}
#endregion

#region IChildrenList implementation

/// <summary>
///     Returns the child object as IChildrenList
/// </summary>
public override IChildrenList Children {
    get => this.InvoicesList;
    set {
    }
}
#endregion

#region Constructors

public InvoiceBaseDTO() {
}
#endregion
}
#endregion

#region SOPInvoiceDTO

/// <summary>
/// Result of invoicing an order: both document numbers, the full invoice and order details, and the
/// rendered PDF bytes.
/// </summary>
[DataContract]
public class SOPInvoiceDTO {
    #region Member Variables

private byte[] _PDF;

    #endregion

#region Constructors

public SOPInvoiceDTO() {
}
#endregion

#region Accessors

[DataMember]
public string SOPInvoiceDocumentNumber { get; set; }

[DataMember]
public string OrderDocumentNumber { get; set; }

[DataMember]
public OrderStatus OrderStatus { get; set; }

/// <summary>
/// Nullable, so null means printability was not determined.
/// </summary>
[DataMember]
public bool? CanPrintInvoice { get; set; }

[DataMember]
public Prilelia.Sage200.Finance.Server.Types.SalesInvoice.SalesInvoiceDTO InvoiceDetails { get; set; }

[DataMember]
public SalesOrderDTO OrderDetails { get; set; }

/// <summary>
/// Raw PDF bytes are serialized inline and may be null when no copy is produced.
/// </summary>
[DataMember]
public byte[] PDF {
    get { return this._PDF; }
    set { this._PDF = value; }
}
#endregion
}
#endregion
}
