using System;
using System.Data;
using System.ComponentModel;
using System.Runtime.Serialization;

using Sage.Common.Data;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

using Sage.Accounting.SystemManager;
using Sage.Accounting.Financials;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.Currency;
using Sage.Accounting.Debtor;
using Sage.Accounting.Products;
using Sage.Accounting.Interop;
using Sage.Accounting.Analysis;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions.Common;
using Sage.Accounting.Exceptions.Financials;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.Sales;
using Sage.Accounting.SOP;

using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.Finance.Server.OrderPayAllocHistory
{
    #region PersistentSOPOrderPayAllocHistory Class

    /// <summary>
    /// Represents a persistent instance of <see cref="SOPOrderPayAllocHistory"/> BusinessObject.
    /// </summary>
    [PersistentObject("SOPOrderPayAllocHistory", "SOPOrderPayAllocHistory")]
    [DataContract(IsReference = true, Namespace = "http://schemas.sage.com/sage200/2011/")]
    public class PersistentSOPOrderPayAllocHistory : PersistentObject
    {
        #region Constants: Field Names
        /// <summary>
        /// Name of the ID field.
        /// </summary>
        public const string FIELD_ID = "ID";
        protected Field _ID;
        /// <summary>
        /// Name of the DocumentNo field.
        /// </summary>
        public const string FIELD_DOCUMENTNO = "DocumentNo";
        protected Field _DocumentNo;
        /// <summary>
        /// Name of the External field.
        /// </summary>
        public const string FIELD_EXTERNAL = "External";
        protected Field _External;
        /// <summary>
        /// Name of the PaymentDate field.
        /// </summary>
        public const string FIELD_PAYMENTDATE = "PaymentDate";
        protected Field _PaymentDate;
        /// <summary>
        /// Name of the PaymentReference field.
        /// </summary>
        public const string FIELD_PAYMENTREFERENCE = "PaymentReference";
        protected Field _PaymentReference;
        /// <summary>
        /// Name of the Payment field.
        /// </summary>
        public const string FIELD_PAYMENT = "Payment";
        protected Field _Payment;
        #endregion
        #region Constructors
        /// <summary>
        /// Initializes a new instance of <see cref="SOPOrderPayAllocHistory"/>.
        /// </summary>
        public PersistentSOPOrderPayAllocHistory() : base() { }
        /// <summary>
        /// Initializes a new instance of <see cref="SOPOrderPayAllocHistory"/> using the given parameters.
        /// </summary>
        /// <param name="connectionData">
        /// Connection parameters for retrieving the <see cref="SOPOrderPayAllocHistory"/> entity from the database.
        /// </param>
        /// <param name="metaDataType">
        /// CLR type of the meta data class for this object.
        /// </param>
        public PersistentSOPOrderPayAllocHistory(ConnectionData connectionData, Type metaDataType) : base(connectionData, metaDataType) { }
        #endregion
        #region Public Properties
        /// <summary>
        /// Gets the <see cref="DbKey"/> unique identifier for this instance.
        /// </summary>
        /// <value>
        /// Data type of the unique identifier is <see cref="DbKey"/>.
        /// </value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(IsReadOnly=true, AllowOverwrite=AllowOverwriteType.Client, IsPrimaryKey=true, IsIndexed = true, IsUnique=true, DbType=DbType.Int64, Precision=11)]
        public virtual DbKey ID
        {
            get
            {
                return _ID.GetDbKey();
            }
		}

        /// <summary>
        /// Gets or sets a <see cref="String"/> referencing the <see cref="DocumentNo"/> property of this instance of <see cref="PersistentSOPOrderPayAllocHistory"/>.
        /// </summary>
        /// <value>
        /// Data type of the <see cref="DocumentNo"/> property is <see cref="String"/>.
        /// </value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(IsIndexed = true, IsUnique=true, DbType=DbType.String, Description="Sales Order Document Number")]
        public virtual string DocumentNo
        {
            get
            {
                return _DocumentNo.GetString();

            }
            set
            {
                _DocumentNo.Value = value;
            }
        }

        /// <summary>
        /// Gets or sets a <see cref="String"/> referencing the <see cref="External"/> property of this instance of <see cref="PersistentSOPOrderPayAllocHistory"/>.
        /// </summary>
        /// <value>
        /// Data type of the <see cref="External"/> property is <see cref="String"/>.
        /// </value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(ColumnName="ExternalID", IsIndexed = true, IsUnique=true, DbType=DbType.String, Description="External Id")]
        public virtual string External
        {
            get
            {
                return _External.GetString();
            }
            set
            {
                _External.Value = value;
            }
        }
        /// <summary>
        /// Gets or sets a <see cref="DateTime"/> referencing the <see cref="PaymentDate"/> property of this instance of <see cref="PersistentSOPOrderPayAllocHistory"/>.
        /// </summary>
        /// <value>
        /// Data type of the <see cref="PaymentDate"/> property is <see cref="DateTime"/>.
        /// </value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(IsNullable=true,DbType=DbType.DateTime)]
        public virtual DateTime PaymentDate
        {
            get
            {
                return _PaymentDate.GetDateTime();
            }
            set
            {
                _PaymentDate.Value = value;
            }
        }

        /// <summary>
        /// Gets or sets a <see cref="String"/> referencing the <see cref="PaymentReference"/> property of this instance of <see cref="PersistentSOPOrderPayAllocHistory"/>.
        /// </summary>
        /// <value>
        /// Data type of the <see cref="PaymentReference"/> property is <see cref="String"/>.
        /// </value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(IsIndexed = true, DbType=DbType.String)]
        public virtual string PaymentReference
        {
            get
            {
                return _PaymentReference.GetString();

            }
            set
            {
                _PaymentReference.Value = value;
            }
        }

        /// <summary>
        /// Gets or sets a <see cref="Decimal"/> reference to the <see cref="Payment"/> property of this instance of <see cref="PersistentSOPOrderPayAllocHistory"/>.
        /// </summary>
        /// <value>
        /// Data type of the <see cref="Payment"/> property is <see cref="Decimal"/>.
        /// </value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=DbType.Decimal, Precision=11)]
        public virtual decimal Payment
        {
            get
            {
                return _Payment.GetDecimal();

            }
            set
            {
                _Payment.Value = value;
            }
        }
        #endregion
    }
    #endregion
    #region PersistentSOPOrderPayAllocHistories Class
    /// <summary>
    /// Represents an object containing a collection of <see cref="PersistentSOPOrderPayAllocHistory"/> objects
    /// </summary>
    [DataContract(IsReference = true, Namespace = "http://schemas.sage.com/sage200/2011/")]
    public class PersistentSOPOrderPayAllocHistories : PersistentObjectCollection
    {
        #region Constructors
        /// <summary>
        /// Initializes a new instance of <see cref="PersistentSOPOrderPayAllocHistory"/>.
        /// </summary>
        public PersistentSOPOrderPayAllocHistories() : base() { }
        #endregion
        #region Public Properties
        /// <summary>
        /// Gets or sets a <see cref="PersistentSOPOrderPayAllocHistory"/> reference to the <see cref="PersistentSOPOrderPayAllocHistory"/> property of this instance of <see cref="PersistentSOPOrderPayAllocHistories"/>.
        /// </summary>
        /// <value>
        /// Data type of the <see cref="PersistentSOPOrderPayAllocHistory"/> property is <see cref="PersistentSOPOrderPayAllocHistory"/>.
        /// </value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PersistentSOPOrderPayAllocHistory this[int index]
        {
            get
            {
                return (PersistentSOPOrderPayAllocHistory)base[index];
            }
            set
            {
                base[index] = value;
            }
        }
        /// <summary>
        /// Gets or sets the <see cref="PersistentObject"/> that represents the base object for the collection.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override PersistentObject Owner
        {
            get
            {
                if (Query.Owner == null)
                {
                    Query.Owner = new PersistentSOPOrderPayAllocHistory();
                }

                return Query.Owner;
            }
            set
            {
                throw new System.ArgumentException("You are not allowed to change the Owner property of a collection");
            }
        }

        /// <summary>
        /// Gets a <see cref="PersistentSOPOrderPayAllocHistory"/> reference to the first object in this collection.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PersistentSOPOrderPayAllocHistory First
        {
            get
            {
                return (PersistentSOPOrderPayAllocHistory)base.First;
            }
        }

        #endregion
    }
    #endregion

    #region SOPOrderPayAllocHistories Class
    /// <summary>
    /// Represents an object container holding zero or more <see cref="SOPOrderPayAllocHistory"/> objects.
    /// </summary>
    [DataContract(IsReference = true, Namespace = "http://schemas.sage.com/sage200/2011/")]
    public class SOPOrderPayAllocHistories : PersistentSOPOrderPayAllocHistories
    {
        #region Constructors
        /// <summary>
        /// Initializes a new instance of <see cref="SOPOrderPayAllocHistory"/>.
        /// </summary>
        public SOPOrderPayAllocHistories() : base() { }
        #endregion
        #region Public Properties
        /// <summary>
        /// Gets or sets a <see cref="SOPOrderPayAllocHistory"/> reference to the <see cref="SOPOrderPayAllocHistory"/> property of this instance of <see cref="SOPOrderPayAllocHistories"/>.
        /// </summary>
        /// <value>
        /// Data type of the <see cref="SOPOrderPayAllocHistory"/> property is <see cref="SOPOrderPayAllocHistory"/>.
        /// </value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual SOPOrderPayAllocHistory this[int index]
        {
            get
            {
                return (SOPOrderPayAllocHistory)base[index];
            }
            set
            {
                base[index] = value;
            }
        }
        /// <summary>
        /// Gets or sets the <see cref="PersistentObject"/> that represents the base object for the collection.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override PersistentObject Owner
        {
            get
            {
                if (Query.Owner == null)
                {
                    Query.Owner = new SOPOrderPayAllocHistory();
                }

                return Query.Owner;
            }
            set
            {
                throw new System.ArgumentException("You are not allowed to change the Owner property of a collection");
            }
        }

        /// <summary>
        /// Gets a <see cref="SOPOrderPayAllocHistory"/> reference to the first object in this collection.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual new SOPOrderPayAllocHistory First
        {
            get
            {
                return (SOPOrderPayAllocHistory)base.First;
            }
        }

        #endregion
    }
    #endregion
    #region SOPOrderPayAllocHistory Class

    /// <summary>
    /// Stored payment record per order, keyed by unique DocumentNo and unique External id.
    /// </summary>
    public class SOPOrderPayAllocHistory : PersistentSOPOrderPayAllocHistory
    {
        public SOPOrderPayAllocHistory() : base() { }
        public SOPOrderPayAllocHistory(ConnectionData connectionData, Type metaDataType) : base(connectionData, metaDataType) { }
    }
    #endregion

    #region SOPOrderPayAllocHistoryAPI Class

    /// <summary>
    /// Class SOPOrderPayAllocHistoryAPI
    /// </summary>
    /// <seealso cref="Prilelia.DTO.Base.Interfaces.IReset" />
    public class SopOrderPayAllocHistoryAPI : Prilelia.DTO.Base.Interfaces.IReset
    {
        private IDateTimeProvider _dateTimeProvider;
        /// <summary>
        /// Null until the first check; afterwards the result is reused for the life of this
        /// instance, and Reset does not clear it.
        /// </summary>
        private bool? _isTableExists;

        public SopOrderPayAllocHistoryAPI(IDateTimeProvider dateTimeProvider)
        {
            _dateTimeProvider = dateTimeProvider;
        }

        public bool Save(string documentNo, string externalId, string paymentReference, decimal payment)
        {
            // A missing table counts as success, so callers carry on and nothing is recorded.
            if (!IsTableExists())
                return true;

            // The input check runs only after the table check, so blank ids are accepted without
            // error when the table is missing.
            if (string.IsNullOrWhiteSpace(documentNo) || string.IsNullOrWhiteSpace(externalId))
                throw new Exception("Document no and id required.");

            // A repeat external id returns false and writes nothing, which is how duplicate
            // payments are ignored. The check and insert are separate steps, so two callers at
            // once can both pass; the unique index on ExternalID then rejects the second insert.
            if (IsExternalIdExists(externalId))
                return false;

            var history = new SOPOrderPayAllocHistory();
            history.DocumentNo = documentNo;
            history.External = externalId;
            // The date comes from the injected provider, not the system clock, so tests can fix
            // it.
            history.PaymentDate = _dateTimeProvider.Now;
            // A null reference is stored as empty text.
            history.PaymentReference = paymentReference ?? string.Empty;
            history.Payment = payment;
            history.Update();

            return true;
        }

        public bool IsExternalIdExists(string externalId)
        {
            if (!IsTableExists())
                return false;

            // The filter is on the External property, which maps to the ExternalID column.
            return FilterById(externalId) != null;
        }

        private SOPOrderPayAllocHistory FilterById(string externalId)
        {
            var collection = new SOPOrderPayAllocHistories();
            collection.Query.Filters.Add(new Filter(PersistentSOPOrderPayAllocHistory.FIELD_EXTERNAL, externalId));
            return collection.First;
        }

        private bool IsTableExists()
        {
            if (_isTableExists.HasValue)
                return _isTableExists.Value;

            try
            {
                // Reading the first row is only a probe: a missing table raises
                // InvalidObjectException, and any other error still propagates.
                var test = new SOPOrderPayAllocHistories().First;
                _isTableExists = true;
            }
            catch (InvalidObjectException)
            {
                _isTableExists = false;
            }

            return _isTableExists.Value;
        }

        /// <summary>
        /// Nothing to reset, and the cached table check is kept across resets.
        /// </summary>
        public void Reset()
        {
        }
    }

    #endregion
}
