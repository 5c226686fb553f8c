/*
 * Container and list types for stock transfers. StockTransferBaseDTO owns a StockTransferList of
 * StockTransferDTO items, links it back to itself as parent, and also exposes it through Children.
 */
#region

using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;

#endregion

namespace Prilelia.Sage200.Finance.Server.Types.StockTransfer {
#region StockTransferList

[CollectionDataContract]
public class StockTransferList : BusinessListBase<StockTransferDTO> {
    protected StockTransferList() {
    }
    /// <summary>
    /// Links the list to its container as soon as it is built.
    /// </summary>
    public StockTransferList(StockTransferBaseDTO parent) {
        SetParent(parent);
    }
}
#endregion

#region StockTransferBaseDTO

/// <summary>
///     DTO for Stock Transfer
/// </summary>
[DataContract]
public class StockTransferBaseDTO : ExtendedMainBusinessDTO {
    private StockTransferList _stockTransferList;

    public StockTransferBaseDTO() {
    }

    #region Accessors

    /// <summary>
    ///     Returns the list of StockTransfer DTOs.
    /// </summary>
    [DataMember]
    [DTOField("Stock Transfers", SpecialProperties.ExtendedProperty)]
    public StockTransferList StockTransferList {
        get {
            // The first read builds the list with this container as parent, so the getter never
            // returns null.
            if (this._stockTransferList == null)
                this._stockTransferList = new StockTransferList(this);

            return this._stockTransferList;
        }

        // An assigned list is re-parented to this container; a null value fails at SetParent.
        set {
            this._stockTransferList = value;
            this._stockTransferList.SetParent(this);
        }
    }
    #endregion

    #region IChildrenList implementation

    /// <summary>
    ///     Returns the child object as IChildrenList
    /// </summary>
    public override IChildrenList Children {
        // The empty setter ignores assignments, so replace the list through StockTransferList.
        get => this.StockTransferList;
        set { }
    }
    #endregion
}
#endregion
}
