/*
 * Extends the persistent nominal reconciliation and reconciliation transaction types with lazily
 * resolved related objects, plus typed collections for both. On first read, a reconciliation loads
 * its nominal account by the stored key and its child transactions by a foreign-key match. A
 * transaction loads its parent reconciliation the same way. After that, each related object is
 * held in its holder field and reused on later reads. The collection classes cast the base indexer
 * and First to the concrete item type. They also pin Owner to a prototype instance created on
 * demand, and their Owner setter throws ArgumentException.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;
using Sage.Common.Data;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;
using DataObjects.NominalLedger;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.Exceptions.Common;
using Sage.Accounting.Exceptions.Financials;
using Sage.Accounting.SystemManager;
using Sage.Accounting.Financials;
using Sage.Accounting.Analysis;
using Sage.Accounting.Common;
using Sage.Accounting.Currency;
using Sage.Accounting.Debtor;
using Sage.Accounting.Products;
using Sage.Accounting.Interop;
using Sage.Accounting.ProjectCosting;
namespace Prilelia.Sage200.Finance.Server.NominalReconciliation
{
    /// <summary>
    /// Reconciliation header whose nominal account and transaction list are fetched only when first
    /// read.
    /// </summary>
    public class PrileliaNLReconciliation : PersistentPrileliaNLReconciliation
    {
        public PrileliaNLReconciliation() : base() { }
        public PrileliaNLReconciliation(ConnectionData connectionData, Type metaDataType) : base(connectionData, metaDataType) { }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual NominalCode NLNominalAccount
        {
            get
            {
                // The factory is consulted only while the object holder is empty, so repeated
                // reads return the same NominalCode instance.
                if (_NLNominalAccountObject.Value == null)
                {
                    // With no stored key the getter caches a new NominalCode from CreateNew
                    // instead of returning null, so a null check on the result does not reveal
                    // whether an account is linked.
                    if (_NLNominalAccount.GetDbKey().IsNull)
                    {
                        _NLNominalAccountObject.ValueRaw = NominalCodeFactory.Factory.CreateNew();
                    }
                    else
                    {
                        _NLNominalAccountObject.ValueRaw = NominalCodeFactory.Factory.Fetch(_NLNominalAccount.GetDbKey());
                    }
                }
                return (NominalCode)_NLNominalAccountObject.Value;
            }
            set
            {
                // The object holder and the key field are set together so the getter and the
                // persisted key agree. Assigning null clears the key, and the next read then
                // yields a fresh CreateNew object.
                _NLNominalAccountObject.Value = value;
                if (value == null)
                {
                    _NLNominalAccount.Value = null;
                }
                else
                {
                    // Only the account's primary key value is persisted in this record.
                    _NLNominalAccount.Value = value.PrimaryKey.Value;
                }
            }
        }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PrileliaNLReconciliationTrans PrileliaNLReconciliationTrans
        {
            get
            {
                // Transactions are matched by pairing this record's FIELD_NOMINALRECONCILIATION
                // with each transaction's FIELD_NOMINALRECONCILIATIONDBKEY. The loaded collection
                // is kept in the holder, so later reads reuse it.
                if (_PrileliaNLReconciliationTran_NominalReconciliationObject.IsNull)
                {
                    _PrileliaNLReconciliationTran_NominalReconciliationObject.ValueRaw = base.GetForeignObjects(new PrileliaNLReconciliationTrans(), PrileliaNLReconciliation.FIELD_NOMINALRECONCILIATION, PrileliaNLReconciliationTran.FIELD_NOMINALRECONCILIATIONDBKEY);
                }
                return (PrileliaNLReconciliationTrans)_PrileliaNLReconciliationTran_NominalReconciliationObject.Value;
            }
        }
    }
    /// <summary>
    /// Reconciliation line that resolves its parent reconciliation from its stored key.
    /// </summary>
    public class PrileliaNLReconciliationTran : PersistentPrileliaNLReconciliationTran
    {
        public PrileliaNLReconciliationTran() : base() { }
        public PrileliaNLReconciliationTran(ConnectionData connectionData, Type metaDataType) : base(connectionData, metaDataType) { }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PrileliaNLReconciliation NominalReconciliation
        {
            get
            {
                // The parent is fetched by key once, while the holder reports IsNull, and reused
                // afterwards.
                if (_NominalReconciliationObject.IsNull)
                {
                    _NominalReconciliationObject.ValueRaw = base.GetForeignObject(new PrileliaNLReconciliation(), _NominalReconciliation.GetDbKey());
                }
                return (PrileliaNLReconciliation)_NominalReconciliationObject.Value;
            }
            set
            {
                // Assignment is handed to the base property, which owns key and object bookkeeping
                // for the parent link.
                base.NominalReconciliation = value;
            }
        }
    }
    /// <summary>
    /// Typed collection of reconciliations for serialization and indexed access.
    /// </summary>
    [DataContract(IsReference = true, Namespace = "http://schemas.sage.com/sage200/2011/")]
    public class PrileliaNLReconciliations : PersistentPrileliaNLReconciliations
    {
        public PrileliaNLReconciliations() : base() { }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PrileliaNLReconciliation this[int index]
        {
            get
            {
                return (PrileliaNLReconciliation)base[index];
            }
            set
            {
                base[index] = value;
            }
        }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override PersistentObject Owner
        {
            get
            {
                // A blank reconciliation serves as the query's owner prototype; it is created only
                // on first access.
                if (Query.Owner == null)
                {
                    Query.Owner = new PrileliaNLReconciliation();
                }
                return Query.Owner;
            }
            set
            {
                // Owner is fixed to the item type, so any assignment is rejected.
                throw new System.ArgumentException("You are not allowed to change the Owner property of a collection");
            }
        }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PrileliaNLReconciliation First
        {
            get
            {
                // Casts the base First result to the concrete type.
                return (PrileliaNLReconciliation)base.First;
            }
        }
    }
    /// <summary>
    /// Typed collection of reconciliation lines; it is the type returned by a reconciliation's
    /// transaction property.
    /// </summary>
    [DataContract(IsReference = true, Namespace = "http://schemas.sage.com/sage200/2011/")]
    public class PrileliaNLReconciliationTrans : PersistentPrileliaNLReconciliationTrans
    {
        public PrileliaNLReconciliationTrans() : base() { }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PrileliaNLReconciliationTran this[int index]
        {
            get
            {
                return (PrileliaNLReconciliationTran)base[index];
            }
            set
            {
                base[index] = value;
            }
        }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override PersistentObject Owner
        {
            get
            {
                if (Query.Owner == null)
                {
                    // A blank transaction becomes the owner prototype on first access.
                    Query.Owner = new PrileliaNLReconciliationTran();
                }
                return Query.Owner;
            }
            set
            {
                // Owner cannot be reassigned.
                throw new System.ArgumentException("You are not allowed to change the Owner property of a collection");
            }
        }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual PrileliaNLReconciliationTran First
        {
            get
            {
                return (PrileliaNLReconciliationTran)base.First;
            }
        }
    }
}
