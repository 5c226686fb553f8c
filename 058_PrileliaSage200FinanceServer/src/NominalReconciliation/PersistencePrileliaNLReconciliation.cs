/*
 * Defines two linked persistent records and a typed collection for each. The first is a
 * reconciliation header tied to a nominal account. The second is a reconciliation line tied to its
 * header and to a posted nominal transaction. Every property reads or writes a protected
 * ObjectStore Field, and the attributes map each one to a table column. Each link pairs a DbKey
 * field with a transient object field: setting a different key clears the cached object, setting
 * the object copies its primary key into the key field, and reading the object loads it by key
 * when the cache is null. The collections cast base members to the concrete record type and create
 * a blank owner on demand.
 */
namespace Prilelia.Sage200.Finance.Server.NominalReconciliation
{
    using System;
    using System.ComponentModel;
    using System.Runtime.Serialization;
    using Sage.Common.Data;
    using Sage.ObjectStore;
    using Sage.ObjectStore.Builder;
    using Sage.ObjectStore.DataAccess;


    /// <remarks>
    /// The Persistent code for a PersistentPrileliaNLReconciliation object,
    /// it holds the persistent data and is accessed through the public class PrileliaNLReconciliation.
    /// Generated from the object PrileliaNLReconciliation
    /// </remarks>
    [PersistentObjectAttribute(TableName="PrileliaNLReconciliation", Name="PrileliaNLReconciliation")]
    [DataContractAttribute(Namespace="http://schemas.sage.com/sage200/2011/", IsReference=true)]
    [ParentRelationshipAttribute(ParentObject="NLReconciliation.NominalLedger.NominalCode", ParentKey="NLNominalAccountID", ChildKey="NLNominalAccountID", InsertOperation=Sage.ObjectStore.Builder.InsertOperation.Always, DeleteOperation=Sage.ObjectStore.Builder.DeleteOperation.Never, ParentTable="NLNominalAccount")]
    [ChildRelationshipAttribute(ParentKey="NominalReconciliationID", ChildObject="PrileliaNLReconciliationTran", ChildKey="NominalReconciliationID", InsertOperation=Sage.ObjectStore.Builder.InsertOperation.Always, DeleteOperation=Sage.ObjectStore.Builder.DeleteOperation.Never)]
    public class PersistentPrileliaNLReconciliation : Sage.ObjectStore.PersistentObject
    {
        /// <summary>
        /// Each FIELD_ constant is the name the object store knows a property by, and the Field
        /// declared after it carries that property's value. FIELD_NOMINALRECONCILIATION is also
        /// passed to GetForeignObjects below as the parent-side key name.
        /// </summary>
        public const string FIELD_NOMINALRECONCILIATION = "NominalReconciliation";
        protected Sage.ObjectStore.Field _NominalReconciliation;
        /// <summary>
        /// The nominal account is exposed under two names: the DbKey form, mapped to the
        /// NLNominalAccountID column, and the object form, which is transient and only caches the
        /// record that key points at.
        /// </summary>
        public const string FIELD_NLNOMINALACCOUNTDBKEY = "NLNominalAccountDbKey";
        public const string FIELD_NLNOMINALACCOUNTOBJECT = "NLNominalAccount";
        /// <summary>
        /// _NLNominalAccount holds the raw key and _NLNominalAccountObject the cached account; the
        /// two properties below keep them in step.
        /// </summary>
        protected Sage.ObjectStore.Field _NLNominalAccount;
        protected Sage.ObjectStore.Field _NLNominalAccountObject;
        public const string FIELD_SESSION = "Session";
        protected Sage.ObjectStore.Field _Session;
        public const string FIELD_NARRATIVE = "Narrative";
        protected Sage.ObjectStore.Field _Narrative;
        public const string FIELD_CreatedBy = "CreatedBy";
        protected Sage.ObjectStore.Field _CreatedBy;
        public const string FIELD_DATECREATED = "DateCreated";
        protected Sage.ObjectStore.Field _DateCreated;
        /// <summary>
        /// This name must match the PrileliaNLReconciliationTrans property, because the store looks
        /// the field up by this string.
        /// </summary>
        public const string FIELD_CODISNLRECONCILIATIONTRAN_NOMINALRECONCILIATIONOBJECT = "PrileliaNLReconciliationTrans";
        /// <summary>
        /// Holds the child line collection once the PrileliaNLReconciliationTrans getter has filled
        /// it; while it reads as null, the next read of that property queries again.
        /// </summary>
        protected Sage.ObjectStore.Field _PrileliaNLReconciliationTran_NominalReconciliationObject;

        /// <summary> 
        /// Constructor for PersistentPrileliaNLReconciliation
        /// </summary>
        public PersistentPrileliaNLReconciliation() : 
                base()
        {
        }
        /// <summary>
        /// Hands the connection data and metadata type straight to the base PersistentObject; the
        /// parameterless constructor above likewise does nothing beyond the base call.
        /// </summary>
        public PersistentPrileliaNLReconciliation(Sage.ObjectStore.ConnectionData connectionData, Type metaDataType) : 
                base(connectionData, metaDataType)
        {
        }

        /// <summary>
        /// Primary key of the header row, mapped to NominalReconciliationID. There is no setter,
        /// and the attribute says it is never overwritten, so this class gives callers no way to
        /// assign it.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(AllowOverwrite=Sage.ObjectStore.Builder.AllowOverwriteType.Never, IsReadOnly=true, IsPrimaryKey=true, IsUnique=true, IsIndexed=true, ColumnName="NominalReconciliationID", DbType=System.Data.DbType.Int64, Precision=19)]
        public virtual Sage.Common.Data.DbKey NominalReconciliation
        {
            get
            {
                return this._NominalReconciliation.GetDbKey();
            }
        }

        /// <summary>
        /// Raw foreign key to the nominal account; this is the column the ParentRelationship
        /// attribute on the class joins on.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.Int64, Precision=19, ColumnName="NLNominalAccountID", FieldPropertyName="_NLNominalAccount", LinkedFieldName="NLNominalAccount")]
        public virtual Sage.Common.Data.DbKey NLNominalAccountDbKey
        {
            get
            {
                return this._NLNominalAccount.GetDbKey();
            }
            // Example: if the key is 10 and the account for 10 is cached, setting 10 again keeps
            // the cache. Setting 11 nulls it, so the next read of NLNominalAccount loads account
            // 11 rather than returning the stale one.
            set
            {
                // Remove object if value has changed
                if ((value != this._NLNominalAccount.GetDbKey()))
                {
                    this._NLNominalAccountObject.Value = null;
                }
                this._NLNominalAccount.Value = value;
            }
        }

        /// <summary>
        /// Transient and nullable, so the object itself is not a column; only the linked
        /// NLNominalAccountDbKey is stored.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.Object, IsTransient=true, IsNullable=true, FieldPropertyName="_NLNominalAccountObject", LinkedFieldName="NLNominalAccountDbKey")]
        public virtual Sage.Accounting.PersistentNominalCode NLNominalAccount
        {
            get
            {
                if (_NLNominalAccountObject.IsNull)
                {
                    // Fetches the account by the current raw key through the base GetForeignObject
                    // and stores it in the cache, so later reads reuse it until the key setter
                    // clears it.
                    _NLNominalAccountObject.ValueRaw = this.GetForeignObject(new Sage.Accounting.PersistentNominalCode(), _NLNominalAccount.GetDbKey());
                }
                return ((Sage.Accounting.PersistentNominalCode)(_NLNominalAccountObject.Value));
            }
            set
            {
                // Store foreign key if we have a valid primary key on the related object
                this._NLNominalAccountObject.Value = value;
                if ((value == null))
                {
                    _NLNominalAccount.Value = null;
                }
                else
                {
                    // Reading NLNominalAccount here returns the object just stored, because the
                    // cache is no longer null. Example: assigning an account whose primary key is
                    // 42 leaves the raw key at 42.
                    _NLNominalAccount.Value = NLNominalAccount.PrimaryKey.Value;
                }
            }
        }

        /// <summary>
        /// SessionID is an Int16 column, so values are limited to the short range; the attribute
        /// declares 0 as its default.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(ColumnName="SessionID", DefaultValue=0, FormatMask="0", DbType=System.Data.DbType.Int16, Precision=5, Scale=0, FormatScale=0)]
        public virtual short Session
        {
            get
            {
                return this._Session.GetInt16();
            }
            set
            {
                this._Session.Value = value;
            }
        }

        /// <summary>
        /// Free-text narrative held as a non-Unicode string with a declared precision of 60.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.AnsiString, Precision=60)]
        public virtual string Narrative
        {
            get
            {
                return this._Narrative.GetString();
            }
            set
            {
                this._Narrative.Value = value;
            }
        }

        /// <summary>
        /// Name of the creator as non-Unicode text with a declared precision of 100; nothing here
        /// fills it in, so callers set it.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.AnsiString, Precision=100)]
        public virtual string CreatedBy
        {
            get
            {
                return this._CreatedBy.GetString();
            }
            set
            {
                this._CreatedBy.Value = value;
            }
        }

        /// <summary>
        /// Creation time of the header; this class does not stamp it, so it holds whatever the
        /// caller assigns.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.DateTime)]
        public virtual System.DateTime DateCreated
        {
            get
            {
                return this._DateCreated.GetDateTime();
            }
            set
            {
                this._DateCreated.Value = value;
            }
        }

        /// <summary>
        /// Read-only view of the header's lines; there is no setter, so lines are changed through
        /// the returned collection.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.Object, IsTransient=true, IsNullable=true, FieldPropertyName="_PrileliaNLReconciliationTran_NominalReconciliationObject")]
        public virtual PersistentPrileliaNLReconciliationTrans PrileliaNLReconciliationTrans
        {
            get
            {
                if (_PrileliaNLReconciliationTran_NominalReconciliationObject.IsNull)
                {
                    // The child lines are loaded on first access by matching their
                    // NominalReconciliationDbKey to this record's key, then kept in the transient
                    // field. Later calls return the same collection without querying again, so
                    // lines saved elsewhere after the first read will not appear through this
                    // instance.
                    _PrileliaNLReconciliationTran_NominalReconciliationObject.ValueRaw = this.GetForeignObjects(new PersistentPrileliaNLReconciliationTrans(), FIELD_NOMINALRECONCILIATION, PersistentPrileliaNLReconciliationTran.FIELD_NOMINALRECONCILIATIONDBKEY);
                }
                // The cached value is cast back to the typed collection, so repeated reads hand
                // out the same instance.
                return ((PersistentPrileliaNLReconciliationTrans)(_PrileliaNLReconciliationTran_NominalReconciliationObject.Value));
            }
        }
    }

    /// <summary>
    /// Typed collection of reconciliation headers, built on PersistentObjectCollection.
    /// </summary>
    [DataContractAttribute(Namespace="http://schemas.sage.com/sage200/2011/", IsReference=true)]
    public class PersistentPrileliaNLReconciliations : Sage.ObjectStore.PersistentObjectCollection
    {
        /// <summary> 
        /// Constructor for PersistentPrileliaNLReconciliations
        /// </summary>
        public PersistentPrileliaNLReconciliations()
        {
        }

        /// <summary>
        /// Casts the base element to the header type; an element of another type makes the cast
        /// throw InvalidCastException.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PersistentPrileliaNLReconciliation this[int index]
        {
            get
            {
                return ((PersistentPrileliaNLReconciliation)(base[index]));
            }
            set
            {
                base[index] = value;
            }
        }
        /// <summary>
        /// The owner is a blank header instance that tells the collection's query which record type
        /// it works with.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override Sage.ObjectStore.PersistentObject Owner
        {
            get
            {
                if ((Query.Owner == null))
                {
                    // Created lazily on first read and kept in Query.Owner, so later reads return
                    // the same instance.
                    Query.Owner = new PersistentPrileliaNLReconciliation();
                }
                return Query.Owner;
            }
            set
            {
                // Replacing the owner is refused outright, so the collection stays bound to the
                // header type.
                throw new System.ArgumentException("You are not allowed to change the Owner property of a collection");
            }
        }
        /// <summary>
        /// Hides the base First with a typed version; it casts whatever the base returns.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new virtual PersistentPrileliaNLReconciliation First
        {
            get
            {
                return ((PersistentPrileliaNLReconciliation)(base.First));
            }
        }
    }

    /// <remarks>
    /// The Persistent code for a PersistentPrileliaNLReconciliationTran object,
    /// it holds the persistent data and is accessed through the public class PrileliaNLReconciliationTran.
    /// Generated from the object PrileliaNLReconciliationTran
    /// </remarks>
    [PersistentObjectAttribute(TableName="PrileliaNLReconciliationTran", Name="PrileliaNLReconciliationTran")]
    [DataContractAttribute(Namespace="http://schemas.sage.com/sage200/2011/", IsReference=true)]
    [ParentRelationshipAttribute(ParentObject="PrileliaNLReconciliation", ParentKey="NominalReconciliationID", ChildKey="NominalReconciliationID", InsertOperation=Sage.ObjectStore.Builder.InsertOperation.Always, DeleteOperation=Sage.ObjectStore.Builder.DeleteOperation.Never)]
    public class PersistentPrileliaNLReconciliationTran : Sage.ObjectStore.PersistentObject
    {
        /// <summary>
        /// Fields of a reconciliation line. Unlike the header, _NominalReconciliation here holds
        /// the foreign key to the parent header, not this row's own primary key.
        /// </summary>
        public const string FIELD_NOMINALRECONCILIATIONTRAN = "NominalReconciliationTran";
        protected Sage.ObjectStore.Field _NominalReconciliationTran;
        public const string FIELD_NOMINALRECONCILIATIONDBKEY = "NominalReconciliationDbKey";
        /// <summary>
        /// Raw parent key, mapped to NominalReconciliationID; the header's
        /// PrileliaNLReconciliationTrans getter matches lines on this value.
        /// </summary>
        protected Sage.ObjectStore.Field _NominalReconciliation;
        public const string FIELD_NOMINALRECONCILIATIONOBJECT = "NominalReconciliation";
        protected Sage.ObjectStore.Field _NominalReconciliationObject;
        public const string FIELD_NLPOSTEDNOMINALTRANDBKEY = "NLPostedNominalTranDbKey";
        protected Sage.ObjectStore.Field _NLPostedNominalTran;
        public const string FIELD_NLPOSTEDNOMINALTRANOBJECT = "NLPostedNominalTran";
        protected Sage.ObjectStore.Field _NLPostedNominalTranObject;
        public const string FIELD_NOTE = "Note";
        protected Sage.ObjectStore.Field _Note;
        public const string FIELD_DATECREATED = "DateCreated";
        protected Sage.ObjectStore.Field _DateCreated;
        public const string FIELD_ALLOCATEDAMOUNT = "AllocatedAmount";
        protected Sage.ObjectStore.Field _AllocatedAmount;

        /// <summary> 
        /// Constructor for PersistentPrileliaNLReconciliationTran
        /// </summary>
        public PersistentPrileliaNLReconciliationTran() : 
                base()
        {
        }
        public PersistentPrileliaNLReconciliationTran(Sage.ObjectStore.ConnectionData connectionData, Type metaDataType) : 
                base(connectionData, metaDataType)
        {
        }

        /// <summary>
        /// Primary key of the line, mapped to NominalReconciliationTranID; it has no setter and the
        /// attribute says it is never overwritten.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(FormatMask="0", AllowOverwrite=Sage.ObjectStore.Builder.AllowOverwriteType.Never, IsReadOnly=true, IsPrimaryKey=true, IsUnique=true, IsIndexed=true, ColumnName="NominalReconciliationTranID", DbType=System.Data.DbType.Int64, Precision=19)]
        public virtual Sage.Common.Data.DbKey NominalReconciliationTran
        {
            get
            {
                return this._NominalReconciliationTran.GetDbKey();
            }
        }

        /// <summary>
        /// Raw key of the owning header. The ParentRelationship attribute on this class joins on
        /// this column.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.Int64, Precision=19, ColumnName="NominalReconciliationID", FieldPropertyName="_NominalReconciliation", LinkedFieldName="NominalReconciliation")]
        public virtual Sage.Common.Data.DbKey NominalReconciliationDbKey
        {
            get
            {
                return this._NominalReconciliation.GetDbKey();
            }
            // Same rule as the account key on the header: only a changed key discards the cached
            // header, so reassigning the same key keeps it.
            set
            {
                // Remove object if value has changed
                if ((value != this._NominalReconciliation.GetDbKey()))
                {
                    this._NominalReconciliationObject.Value = null;
                }
                this._NominalReconciliation.Value = value;
            }
        }

        /// <summary>
        /// Cached parent header, loaded by the raw key on first read and kept until the key
        /// changes.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.Object, IsTransient=true, IsNullable=true, FieldPropertyName="_NominalReconciliationObject", LinkedFieldName="NominalReconciliationDbKey")]
        public virtual PersistentPrileliaNLReconciliation NominalReconciliation
        {
            get
            {
                if (_NominalReconciliationObject.IsNull)
                {
                    _NominalReconciliationObject.ValueRaw = this.GetForeignObject(new PersistentPrileliaNLReconciliation(), _NominalReconciliation.GetDbKey());
                }
                return ((PersistentPrileliaNLReconciliation)(_NominalReconciliationObject.Value));
            }
            set
            {
                // Store foreign key if we have a valid primary key on the related object
                this._NominalReconciliationObject.Value = value;
                if ((value == null))
                {
                    _NominalReconciliation.Value = null;
                }
                else
                {
                    // The header just stored supplies its primary key, so the line's parent key
                    // follows the object assigned.
                    _NominalReconciliation.Value = this.NominalReconciliation.PrimaryKey.Value;
                }
            }
        }

        /// <summary>
        /// Marked nullable, so a line may exist without a posted nominal transaction; the header's
        /// account key carries no such flag.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.Int64, Precision=19, Scale=0, FormatScale=0, ColumnName="NLPostedNominalTranID", IsNullable=true, FieldPropertyName="_NLPostedNominalTran", LinkedFieldName="NLPostedNominalTran")]
        public virtual Sage.Common.Data.DbKey NLPostedNominalTranDbKey
        {
            get
            {
                return this._NLPostedNominalTran.GetDbKey();
            }
            set
            {
                // Remove object if value has changed
                if ((value != this._NLPostedNominalTran.GetDbKey()))
                {
                    this._NLPostedNominalTranObject.Value = null;
                }
                this._NLPostedNominalTran.Value = value;
            }
        }

        /// <summary>
        /// Cached posted transaction, loaded through GetForeignObject with the raw key when the
        /// cache reads as null.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.Object, IsTransient=true, IsNullable=true, FieldPropertyName="_NLPostedNominalTranObject", LinkedFieldName="NLPostedNominalTranDbKey")]
        public virtual Sage.Accounting.PersistentNLPostedNominalTran NLPostedNominalTran
        {
            get
            {
                if (_NLPostedNominalTranObject.IsNull)
                {
                    _NLPostedNominalTranObject.ValueRaw = this.GetForeignObject(new Sage.Accounting.PersistentNLPostedNominalTran(), _NLPostedNominalTran.GetDbKey());
                }
                return ((Sage.Accounting.PersistentNLPostedNominalTran)(_NLPostedNominalTranObject.Value));
            }
            set
            {
                // Store foreign key if we have a valid primary key on the related object
                this._NLPostedNominalTranObject.Value = value;
                if ((value == null))
                {
                    _NLPostedNominalTran.Value = null;
                }
                else
                {
                    // Copies the assigned transaction's primary key into the raw key field,
                    // keeping the key and the cached object on the same record.
                    _NLPostedNominalTran.Value = NLPostedNominalTran.PrimaryKey.Value;
                }
            }
        }

        /// <summary>
        /// Per-line note held as non-Unicode text with a declared precision of 100.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.AnsiString, Precision=100)]
        public virtual string Note
        {
            get
            {
                return this._Note.GetString();
            }
            set
            {
                this._Note.Value = value;
            }
        }

        /// <summary>
        /// Creation time of the line; the declared precision of 23 appears only on this date, not
        /// on the header's.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.DateTime, Precision=23)]
        public virtual System.DateTime DateCreated
        {
            get
            {
                return this._DateCreated.GetDateTime();
            }
            set
            {
                this._DateCreated.Value = value;
            }
        }

        /// <summary>
        /// The amount is typed as a string column with a declared precision of 12, so callers
        /// convert to and from numbers themselves.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [MetaDataField(DbType=System.Data.DbType.String, Precision=12)]
        public virtual string AllocatedAmount
        {
            get
            {
                return this._AllocatedAmount.GetString();
            }
            set
            {
                this._AllocatedAmount.Value = value;
            }
        }
    }

    /// <summary>
    /// Collection of PersistentPrileliaNLReconciliationTran objects.
    /// </summary>
    [DataContractAttribute(Namespace="http://schemas.sage.com/sage200/2011/", IsReference=true)]
    public class PersistentPrileliaNLReconciliationTrans : Sage.ObjectStore.PersistentObjectCollection
    {
        /// <summary> 
        /// Constructor for PersistentPrileliaNLReconciliationTrans
        /// </summary>
        public PersistentPrileliaNLReconciliationTrans()
        {
        }

        /// <summary>
        /// Typed indexer over the line collection; the cast throws if an element is not a line.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PersistentPrileliaNLReconciliationTran this[int index]
        {
            get
            {
                return ((PersistentPrileliaNLReconciliationTran)(base[index]));
            }
            set
            {
                base[index] = value;
            }
        }
        /// <summary>
        /// Reports a blank line instance as owner, created on first read and stored in Query.Owner
        /// for reuse.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override Sage.ObjectStore.PersistentObject Owner
        {
            get
            {
                if ((Query.Owner == null))
                {
                    Query.Owner = new PersistentPrileliaNLReconciliationTran();
                }
                return Query.Owner;
            }
            set
            {
                // The owner cannot be replaced, so the collection stays tied to the line type.
                throw new System.ArgumentException("You are not allowed to change the Owner property of a collection");
            }
        }
        /// <summary>
        /// Typed First for lines; it hides the base member and casts its result.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new virtual PersistentPrileliaNLReconciliationTran First
        {
            get
            {
                return ((PersistentPrileliaNLReconciliationTran)(base.First));
            }
        }
    }
}
