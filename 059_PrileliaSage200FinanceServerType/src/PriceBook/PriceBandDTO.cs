/*
 * Defines the serializable shapes used to browse, edit, download and delete price bands, together
 * with the typed collections that bind detail rows to their owning header. The editable DTOs
 * derive from ExtendedMainBusinessDTO and expose their child collection through the Children
 * override. Each typed list is built with its parent, so a row can walk back up through
 * ParentList.Parent. Child lists and nested objects are created lazily on first read, so those
 * getters return an empty container rather than null. In the classes marked DataContract, only
 * members marked DataMember are serialized, so the work lists, save option and stock-code array on
 * PriceBandsDTO stay with the process that fills them.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.PriceBook
{
    [DataContract]
    public class PriceBandBrowseDTO 
    {
        /// <summary>
        /// Rejects null for the three required values, but empty strings pass. Currency, StartDate
        /// and EndDate are not set here and keep their defaults (null) until assigned through their
        /// properties.
        /// </summary>
        public PriceBandBrowseDTO(string name, string description, string priceBandType)
        {
            if (name == null)
                throw new ArgumentNullException("name");
            if (description == null)
                throw new ArgumentNullException("description");
            if (priceBandType == null)
                throw new ArgumentNullException("priceBandType");

            Name = name;
            Description = description;
            PriceBandType = priceBandType;
        }

        /// <summary>
        /// Leaves every member at its default, for callers that fill the properties one by one.
        /// </summary>
        public PriceBandBrowseDTO()
        {
        }

        [DataMember]
        [DTOField("Price Band Name")]
        public string Name
        {
            get
            {
                return _Name;
            }

            set
            {
                _Name = value;
            }
        }

        [DataMember]
        [DTOField("Price Band Description")]
        public string Description
        {
            get
            {
                return _Description;
            }

            set
            {
                _Description = value;
            }
        }

        [DataMember]
        [DTOField("Price Band Currency")]
        public string Currency
        {
            get
            {
                return _Currency;
            }

            set
            {
                _Currency = value;
            }
        }

        [DataMember]
        [DTOField("Price Band Type")]
        public string PriceBandType
        {
            get
            {
                return _PriceBandType;
            }

            set
            {
                _PriceBandType = value;
            }
        }

        [DataMember]
        [DTOField("Price Band Start Date")]
        public DateTime? StartDate
        {
            get
            {
                return _StartDate;
            }

            set
            {
                _StartDate = value;
            }
        }

        [DataMember]
        [DTOField("Price Band End Date")]
        public DateTime? EndDate
        {
            get
            {
                return _EndDate;
            }

            set
            {
                _EndDate = value;
            }
        }

        /// <summary>
        /// ID has no DataMember attribute, and this class is marked DataContract, so the value is
        /// never serialized. A copy received over the wire always reads 0.
        /// </summary>
        public int ID
        {
            get
            {
                return _ID;
            }
            set
            {
                _ID = value;
            }
        }
        private string _Name;
        private string _Description;
        private string _Currency;
        private string _PriceBandType;
        private DateTime? _StartDate;
        private DateTime? _EndDate;
        private int _ID;
    }


    /// <summary>
    /// Row shape for listing customers, with reference, name and currency only. It has no
    /// constructor checks, so any member may be null.
    /// </summary>
    [DataContract]
    public class LinkedCustomerBrowseDTO
    {
        public LinkedCustomerBrowseDTO()
        {
            
        }
        [DataMember()]
        public string Reference
        {
            get
            {
                return _Reference;
            }

            set
            {
                _Reference = value;
            }
        }

        [DataMember()]
        public string Name
        {
            get
            {
                return _Name;
            }

            set
            {
                _Name = value;
            }
        }

        [DataMember()]
        public string Currency
        {
            get
            {
                return _Currency;
            }

            set
            {
                _Currency = value;
            }
        }
        private string _Reference;
        private string _Name;
        private string _Currency;
    }


    /// <summary>
    /// Collection of customer rows owned by a PriceBandsDTO. The public constructor records that
    /// owner through SetParent. The protected parameterless one leaves the parent unset and is
    /// reachable only from derived types or through reflection.
    /// </summary>
    [CollectionDataContract]
    public class PriceBandsCustomerList : BusinessListBase<PriceBandsCustomerDTO>
    {
        protected PriceBandsCustomerList()
        { }
        public PriceBandsCustomerList(PriceBandsDTO parent)
        {
            SetParent(parent);
        }
    }


    /// <summary>
    /// Detail rows of a PriceBandsDTO. Rows placed here can reach their header through
    /// PriceBandsDetailDTO.PriceBandsDTO, which casts this list's parent.
    /// </summary>
    [CollectionDataContract]
    public class PriceBandDetailList : BusinessListBase<PriceBandsDetailDTO>
    {
        protected PriceBandDetailList()
        { }
        public PriceBandDetailList(PriceBandsDTO parent)
        {
            SetParent(parent);
        }
    }

    /// <summary>
    /// Arguments for a download request, naming the band, the download mode and an optional set of
    /// stock item codes.
    /// </summary>
    [DataContract]
    public class PriceBandDownloadParameters
    {
        public PriceBandDownloadParameters(string name, PriceBandDownloadType priceBandDownloadType, List<string> stockItemsToDownload)
        {
            // A name is required except in ALL mode. For example, (null, ALL, list) is accepted,
            // while null with any other mode throws ArgumentNullException. stockItemsToDownload is
            // not checked and may be null.
            if (name == null && priceBandDownloadType != PriceBandDownloadType.ALL)
                throw new ArgumentNullException("name");
            Name = name;
            PriceBandDownloadType = priceBandDownloadType;
            StockItemsToDownload = stockItemsToDownload;
        }

        public PriceBandDownloadParameters()
        {
        }

        [DataMember]
        public string Name
        {
            get
            {
                return _Name;
            }

            set
            {
                _Name = value;
            }
        }

        [DataMember]
        public PriceBandDownloadType PriceBandDownloadType
        {
            get
            {
                return _PriceBandDownloadType;
            }

            set
            {
                _PriceBandDownloadType = value;
            }
        }

        [DataMember]
        public List<string> StockItemsToDownload
        {
            get
            {
                return _StockItemsToDownload;
            }

            set
            {
                _StockItemsToDownload = value;
            }
        }

        private string _Name;
        private PriceBandDownloadType _PriceBandDownloadType;
        private List<string> _StockItemsToDownload;
    }

    /// <summary>
    /// Reports the outcome for one named band through IsDeleted and ErrorMessage. Because SourceId
    /// is typed object, whatever runtime type is stored there must be one the data contract
    /// serializer can resolve, or serialization fails.
    /// </summary>
    [DataContract]
    public class PriceBandDeleteParameter
    {
        public PriceBandDeleteParameter()
        {
            
        }

        [DataMember]
        public string Name
        {
            get
            {
                return _Name;
            }

            set
            {
                _Name = value;
            }
        }

        [DataMember]
        public bool IsDeleted
        {
            get
            {
                return _IsDeleted;
            }

            set
            {
                _IsDeleted = value;
            }
        }


        [DataMember]
        public string ErrorMessage
        {
            get
            {
                return _ErrorMessage;
            }

            set
            {
                _ErrorMessage = value;
            }
        }

        [DataMember]
        public object SourceId
        {
            get
            {
                return _SourceId;
            }

            set
            {
                _SourceId = value;
            }
        }
        private string _Name;
        private bool _IsDeleted;
        private string _ErrorMessage;
        private object _SourceId;
    }

    /// <summary>
    /// Collection of PriceBandsExtDTO rows whose owner is a PriceBandsBaseDTO rather than a
    /// PriceBandsDTO.
    /// </summary>
    [CollectionDataContract]
    public class PriceBandList : BusinessListBase<PriceBandsExtDTO>
    {
        protected PriceBandList()
        { }
        public PriceBandList(PriceBandsBaseDTO parent)
        {
            SetParent(parent);
        }
    }


    /// <summary>
    /// Groups the price band entries for one stock item. In the ordinary layout the entries live in
    /// PriceBandDetailList; in the SideBySide layout they live in MainPriceBand.PriceBands, and
    /// IsEmpty checks whichever one applies.
    /// </summary>
    public class PriceBandsBaseDTO : ExtendedMainBusinessDTO
    {
        public PriceBandsBaseDTO()
        {
            // New instances start at 1 instead of 0. The data contract serializer does not run
            // constructors, so a deserialized instance takes this value from the payload instead.
            TransactionSizeLevel = 1;
        }

        [DataMember()]
        [DTOField("Stock Code")]
        public string StockItemCode
        {
            get
            {
                return _StockItemCode;
            }

            set
            {
                _StockItemCode = value;
            }
        }

        [DataMember()]
        [DTOField("Stock Name", SpecialProperties = SpecialProperties.ReadOnly)]
        public string StockItemDescription
        {
            get
            {
                return _StockItemDescription;
            }

            set
            {
                _StockItemDescription = value;
            }
        }

        [DataMember()]
        [DTOField("Stock Item Standard Price", SpecialProperties = SpecialProperties.ReadOnly)]
        public double? StandardPrice
        {
            get
            {
                return _StandardPrice;
            }

            set
            {
                _StandardPrice = value;
            }
        }

        [DataMember()]
        [DTOField("Price Band List", SpecialProperties = SpecialProperties.ChildList)]
        public PriceBandList PriceBandDetailList
        {
            get
            {
                // First read creates the list with this object as parent, so the getter never
                // returns null.
                if (_priceBandList == null)
                    _priceBandList = new PriceBandList(this);
                return _priceBandList;
            }
            set
            {
                // The incoming list must not be null, because SetParent is called on it straight
                // away. Re-parenting keeps a list built for another owner pointing back at this
                // one.
                _priceBandList = value;
                _priceBandList.SetParent(this);
            }
        }

        /// <summary>
        /// Hands the base class the same list as PriceBandDetailList. The setter discards its
        /// value, so the list can be replaced only through PriceBandDetailList.
        /// </summary>
        public override IChildrenList Children
        {
            get 
            {
                return PriceBandDetailList;
            }
            set 
            {
                
            }
        }
        

        [DataMember()]
        [DTOField("Price Bands", SpecialProperties.SideBySide)]
        public PriceBandsMainDTO MainPriceBand
        {
            get
            {
                // Lazily created, like the detail list. Because of this, IsEmpty can read
                // MainPriceBand.PriceBands without a null check.
                if (_priceBandsMainDto == null)
                    _priceBandsMainDto = new PriceBandsMainDTO();
                return _priceBandsMainDto;            
            }
            set
            {
                _priceBandsMainDto = value;
            }
        }
        public override bool IsEmpty()
        {
            // Picks the emptiness rule by layout. For SideBySide, a MainPriceBand holding 0 bands
            // counts as empty and 2 bands does not. Every other type defers to the base rule. Both
            // getters on that path create empty containers, so the call cannot hit null.
            if (this.PriceBandType != Types.PriceBook.PriceBandType.SideBySide)
                return base.IsEmpty();
            else
                return this.MainPriceBand.PriceBands.Count == 0;
        }

        [DataMember]
        public PriceBandType PriceBandType
        {
            get
            {
                return _PriceBandType;
            }

            set
            {
                _PriceBandType = value;
            }
        }
        [DataMember]
        public int TransactionSizeLevel
        {
            get
            {
                return _TransactionSizeLevel;
            }

            set
            {
                _TransactionSizeLevel = value;
            }
        }
        
        private string _StockItemCode;
        private string _StockItemDescription;
        private double? _StandardPrice;
        private PriceBandList _priceBandList;
        private PriceBandsMainDTO _priceBandsMainDto;
        private PriceBandType _PriceBandType;
        private int _TransactionSizeLevel;
    }

    /// <summary>
    /// One customer code and name pair, the element type of PriceBandsCustomerList. Neither field
    /// is checked or defaulted.
    /// </summary>
    public class PriceBandsCustomerDTO : ExtendedMainBusinessDTO
    {
        public PriceBandsCustomerDTO()
        {
        }
        [DataMember]
        [DTOField("Customer Code")]
        public string Customer
        {
            get
            {
                return _Customer;
            }
            set
            {
                _Customer = value;
            }

        }
        [DataMember]
        [DTOField("Customer Name")]
        public string CustomerName
        {
            get
            {
                return _CustomerName;
            }
            set
            {
                _CustomerName = value;
            }
        }
        private string _Customer;
        private string _CustomerName;
    }


    /// <summary>
    /// One stock item row inside a price band. Price is the entered value; UseStandardPrice and the
    /// read-only StandardPrice and Unit sit beside it. Both prices are decimal here, while
    /// PriceBandsBaseDTO keeps its standard price as double.
    /// </summary>
    [DataContract]
    public class PriceBandsDetailDTO : ExtendedMainBusinessDTO
    {
        public PriceBandsDetailDTO()
        {
            
        }

        [DataMember()]
        [DTOField("Stock Code")]
        public string StockItemCode
        {
            get
            {
                return _StockItemCode;
            }

            set
            {
                _StockItemCode = value;
            }
        }
        [DataMember()]
        [DTOField("Stock Description", SpecialProperties = SpecialProperties.ReadOnly)]
        public string StockItemDescription
        {
            get
            {
                return _StockItemDescription;
            }

            set
            {
                _StockItemDescription = value;
            }
        }

        [DataMember()]
        [DTOField("Use Standard Price(Y/N)?")]
        public bool? UseStandardPrice
        {
            get
            {
                return _UseStandardPrice;
            }

            set
            {
                _UseStandardPrice = value;
            }
        }

        [DataMember()]
        [DTOField("Price")]
        public decimal? Price
        {
            get
            {
                return _Price;
            }

            set
            {
                _Price = value;
            }
        }

        [DataMember()]
        [DTOField("Stock Item Unit", SpecialProperties = SpecialProperties.ReadOnly)]
        public string Unit
        {
            get
            {
                return _Unit;
            }

            set
            {
                _Unit = value;
            }
        }

        [DataMember()]
        [DTOField("Standard Price", SpecialProperties = SpecialProperties.ReadOnly)]
        public decimal? StandardPrice
        {
            get
            {
                return _StandardPrice;
            }

            set
            {
                _StandardPrice = value;
            }
        }

        /// <summary>
        /// Reaches the owning header through the list that holds this row. It works only when that
        /// list's Parent is a PriceBandsDTO, as with a PriceBandDetailList built with one; any
        /// other parent type makes the cast throw InvalidCastException. This property is not a
        /// DataMember, so it is not serialized.
        /// </summary>
        public PriceBandsDTO PriceBandsDTO
        {
            get
            {
                return (PriceBandsDTO)ParentList.Parent;
            }
        }

        private string _StockItemCode;
        private string _StockItemDescription;
        private bool? _UseStandardPrice;
        private decimal? _Price;
        private string _Unit;
        private decimal? _StandardPrice;
    }

    /// <summary>
    /// Header of one price band with its detail rows. The non-serialized lists and settings further
    /// down hold work for the current process only.
    /// </summary>
    [DataContract]
    public class PriceBandsDTO : ExtendedMainBusinessDTO
    {
        #region Overridden Methods

        public PriceBandsDTO()
        {
           
        }
        #endregion

        #region Price Bands Properties

        [DataMember]
        [DTOField("Price Band Name")]
        public string Name
        {
            get
            {
                return _Name;
            }
            set
            {
                _Name = value;
            }
        }
        [DataMember]
        [DTOField("Price Band Description")]
        public string Description
        {
            get
            {
                return _Description;
            }
            set
            {
                _Description = value;
            }
        }

        [DataMember]
        [DTOField("Price Band Currency")]
        public string Currency
        {
            get
            {
                return _Currency;
            }
            set
            {
                _Currency = value;
            }
        }


        /// <summary>
        /// Kept as a string here, while PriceBandsBaseDTO uses the PriceBandType enum, so values
        /// moving between the two need converting.
        /// </summary>
        [DataMember]
        [DTOField("Price Band Type(Default Universal)")]
        public string PriceBandType
        {
            get
            {
                return _PriceBandType;
            }
            set
            {
                _PriceBandType = value;
            }

        }

        [DataMember]
        [DTOField("Is Active(Y/N)?")]
        public bool? IsActive
        {
            get
            {
                return _IsActive;
            }
            set
            {
                _IsActive = value;
            }
        }

        [DataMember]
        [DTOField("Price Band Start Date")]
        public DateTime? StartDate
        {
            get
            {
                return _StartDate;
            }
            set
            {
                _StartDate = value;
            }
        }


        [DataMember]
        [DTOField("Price Band End Date")]
        public DateTime? EndDate
        {
            get
            {
                return _EndDate;
            }
            set
            {
                _EndDate = value;
            }
        }

        [DataMember]
        [DTOField("Starting price method")]
        public string SetStartingPrices
        {
            get
            {
                return _SetStartingPrices;
            }
            set
            {
                _SetStartingPrices = value;
            }
        }

        [DataMember]
        [DTOField("Source starting prices")]
        public string PricesFromPriceBand
        {
            get
            {
                return _PricesFromPriceBand;
            }
            set
            {
                _PricesFromPriceBand = value;
            }
        }

        [DataMember]
        public int UniversalPricesAdded
        {
            get
            {
                return _UniversalPricesAdded;
            }
            set
            {
                _UniversalPricesAdded = value;
            }
        }



        [DataMember]
        [DTOField("Price Band Detail List", SpecialProperties = SpecialProperties.ChildList)]
        public PriceBandDetailList PriceBandDetailList
        {
            get
            {
                // Created on first read with this header as parent, so rows added through the
                // getter can reach back to it.
                if (_priceBandDetailList == null)
                    _priceBandDetailList = new PriceBandDetailList(this);
                return _priceBandDetailList;
            }
            set
            {
                // A null value throws when SetParent is called on it. A list taken from another
                // header is re-pointed to this one.
                _priceBandDetailList = value;
                _priceBandDetailList.SetParent(this);
            }
        }

        public override IChildrenList Children
        {
            get
            {
                return PriceBandDetailList;
            }
            set
            {
            }
        }

        #endregion

        #region Not KeepAlive Properties

        /// <summary>
        /// These three lazily created lists are not DataMembers, so they are never serialized. On a
        /// freshly deserialized instance they start empty, and they hold only what the current
        /// process adds. Each getter creates its list on first read and never returns null.
        /// </summary>
        [IgnoreDataMember]
        private List<IDisposable> _customersToDelete;
        public List<IDisposable> CustomersToDelete
        {
            get
            {
                if (_customersToDelete == null)
                    _customersToDelete = new List<IDisposable>();
                return _customersToDelete;
            }
        }
        /// <summary>
        /// Linked Customers To be added
        /// </summary>
        [IgnoreDataMember]
        private List<IDisposable> _customerToAdd;
        public List<IDisposable> CustomersToAdd
        {
            get
            {
                if (_customerToAdd == null)
                    _customerToAdd = new List<IDisposable>();
                return _customerToAdd;
            }
        }

        [IgnoreDataMember]
        private List<IDisposable> _stockItemPricesToUpdate;
        public List<IDisposable> StockItemPricesToUpdate
        {
            get
            {
                if (_stockItemPricesToUpdate == null)
                    _stockItemPricesToUpdate = new List<IDisposable>();
                return _stockItemPricesToUpdate;
            }
        }
        /// <summary>
        /// Neither SaveOption nor CurrentStockCodes is a DataMember, so both exist only on the
        /// instance that sets them. CurrentStockCodes is not created lazily and stays null until
        /// assigned.
        /// </summary>
        PriceListSaveOption _SaveOption;
        public PriceListSaveOption SaveOption
        {
            get
            {
                return this._SaveOption;
            }
            set
            {
                this._SaveOption = value;
            }
        }
        string[] _CurrentStockCodes;
        public string[] CurrentStockCodes
        {
            get
            {
                return this._CurrentStockCodes;
            }
            set
            {
                this._CurrentStockCodes = value;
            }
        }

        #endregion
        /// <summary>
        /// This function checks to see if the price band has a start date set.
        /// </summary>
        public bool HasAStartDate()
        {
            // A value whose year equals DateTime.MinValue's year (1) counts as unset, and only the
            // year is compared. So 0001-06-01 returns false, while any date in a later year
            // returns true. A null StartDate short-circuits to false before .Value is read.
            return this.StartDate.HasValue == true &&
                this.StartDate.Value.Year != DateTime.MinValue.Year;
        }
        #region DataMembers
        private string _Name;
        private string _Description;
        private string _Currency;
        private string _PriceBandType;
        private bool? _IsActive;
        private DateTime? _StartDate;
        private DateTime? _EndDate;
        private string _SetStartingPrices;
        private string _PricesFromPriceBand;
        private int _UniversalPricesAdded;
        private PriceBandDetailList _priceBandDetailList;
        #endregion

    }

    /// <summary>
    /// Adds no members of its own. It serves as the element type of PriceBandList, so those rows
    /// carry the full PriceBandsDTO shape.
    /// </summary>
    public class PriceBandsExtDTO : PriceBandsDTO
    {
        #region Overridden Methods

        public PriceBandsExtDTO()
        {
                
        }

        #endregion
    }
    /// <summary>
    /// Holds the bands shown side by side for one stock item. PriceBandsBaseDTO.IsEmpty counts this
    /// list for the SideBySide layout.
    /// </summary>
    public class PriceBandsMainDTO : ExtendedBusinessDTO
    {
        #region Overridden Methods

        public PriceBandsMainDTO()
        {
        }

        #endregion

        #region Properties
        
        [DataMember]
        [DTOFieldArray("Price Bands", 5, SpecialProperties = SpecialProperties.SideBySide)]
        public List<PriceBandsDTO> PriceBands
        {
            get
            {
                // Assigning null through the setter causes no failure: the next read replaces it
                // with a new empty list. The setter itself does no re-parenting.
                if (_priceBandList == null)
                    _priceBandList = new List<PriceBandsDTO>();
                return _priceBandList;
            }
            set
            {
                _priceBandList = value;
            }
        }
        #endregion

        #region Private Members
        private List<PriceBandsDTO> _priceBandList;
        #endregion
    }

    /// <summary>
    /// Carries a band's name, description and currency only. Unlike PriceBandBrowseDTO, its
    /// three-argument constructor accepts null for every value.
    /// </summary>
    [DataContract]
    public class PriceBandAndOrderDiscountDTO
    {
        public PriceBandAndOrderDiscountDTO()
        {
           
        }
        public PriceBandAndOrderDiscountDTO(string name, string description, string currency)
        {
            Name = name;
            Description = description;
            Currency = currency;
        }

        [DataMember]
        public string Name
        {
            get
            {
                return _Name;
            }

            set
            {
                _Name = value;
            }
        }

        [DataMember]
        public string Description
        {
            get
            {
                return _Description;
            }

            set
            {
                _Description = value;
            }
        }

        [DataMember]
        public string Currency
        {
            get
            {
                return _Currency;
            }

            set
            {
                _Currency = value;
            }
        }

        private string _Name;
        private string _Description;
        private string _Currency;
    }
}
