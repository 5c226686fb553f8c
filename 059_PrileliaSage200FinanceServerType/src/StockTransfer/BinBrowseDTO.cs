/*
 * Serializable record that pairs a warehouse and a name with allocated and free stock quantities;
 * it only stores values and has no logic.
 */
#region

using System.Runtime.Serialization;

#endregion

namespace Prilelia.Sage200.Finance.Server.Types.StockTransfer {
/// <summary>
///     Data transfer object for Bin Browse
/// </summary>
[DataContract]
public class BinBrowseDTO {
    private decimal? _AllocatedStock;

    private decimal? _FreeStock;

    private string _Name;

    #region Member Variables

    private string _Warehouse;

    #endregion

    #region Accessors

    [DataMember]
    public string Warehouse {
        get { return this._Warehouse; }
        set { this._Warehouse = value; }
    }

    [DataMember]
    public string Name {
        get { return this._Name; }
        set { this._Name = value; }
    }

    /// <summary>
    /// Both stock quantities are nullable, so a missing figure stays distinct from zero.
    /// </summary>
    [DataMember]
    public decimal? AllocatedStock {
        get { return this._AllocatedStock; }
        set { this._AllocatedStock = value; }
    }

    [DataMember]
    public decimal? FreeStock {
        get { return this._FreeStock; }
        set { this._FreeStock = value; }
    }
    #endregion
}
}
