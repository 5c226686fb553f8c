// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.Common - shared accounting
// objects: locks, nominal specifications, analysis codes, memo notes, document layouts and
// temporary document numbers.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.SystemManager;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting.Common
{
    /// <summary>An edit lock on an object, held until disposed.</summary>
    public partial class ActiveLock : MetaDataObject
    {
        internal ActiveLock(object target) { Target = target; }
        public object Target { get; }
    }

    /// <summary>A lock on a set of documents that other users must not change meanwhile.</summary>
    public partial class ConcurrencyLock : IDisposable
    {
        public ConcurrencyLockKey LockKey { get; set; }
        public List<string> FieldValues { get; } = new List<string>();
        public void AddFieldValue(string value) => FieldValues.Add(value);
        /// <summary>
        /// Disposing releases nothing here, and this stub never takes a lock (it only collects the
        /// key and the field values), so other users are never kept from changing the documents;
        /// the SDK's ConcurrencyLock holds the documents against other users until it is disposed.
        /// </summary>
        public void Dispose() { }
    }

    public partial class ConcurrencyLockKey
    {
        public ConcurrencyLockKey(string table, string value) { Table = table; Value = value; }
        public string Table { get; }
        public string Value { get; }
    }

    /// <summary>An address of an account.</summary>
    public abstract partial class Address : PersistableBusinessObject
    {
    }

    /// <summary>A nominal account, cost centre and department.</summary>
    public partial class NominalSpecification : IDisposable
    {
        public virtual string Reference { get; set; }
        public virtual string CostCentre { get; set; }
        public virtual string Department { get; set; }

        /// <summary>The account a company setting (such as the tax control account) names, in
        /// the form "reference" or "reference/costcentre/department".</summary>
        internal static NominalSpecification ForSetting(string setting)
        {
            var value = Convert.ToString(typeof(SystemSetting).GetProperty(setting)?.GetValue(SystemSettingFactory.Factory.Fetch())) ?? "";
            var parts = value.Split('/');
            return new NominalSpecification { Reference = parts[0], CostCentre = parts.Length > 1 ? parts[1] : "", Department = parts.Length > 2 ? parts[2] : "" };
        }

        public override string ToString() => Reference + " " + CostCentre + " " + Department;
        public void Dispose() { }
    }

    public partial class NominalSpecificationFactory : ObjectFactory<NominalSpecificationFactory, NominalSpecification>
    {
        public virtual NominalSpecification CreateBlank() => new NominalSpecification { Reference = "", CostCentre = "", Department = "" };
        public virtual NominalSpecification CreateNew(string reference, string costCentre, string department) =>
            new NominalSpecification { Reference = reference, CostCentre = costCentre, Department = department };
    }

    /// <summary>Which analysis code a property of an entity holds.</summary>
    [PersistentObject(TableName = "SYSAnalysisCodeMapping")]
    public partial class AnalysisCodeMapping : PersistableBusinessObject
    {
        public virtual string EntityClassName { get; set; }
        public virtual string PropertyName { get; set; }
        public virtual int SlotIndex { get; set; }
        public virtual bool IsMandatory { get; set; }
        public virtual string Configured => AnalysisCode?.Name;
        public virtual string FriendlyPropertyName { get; set; }
        public virtual DbKey AnalysisCodeDbKey { get; set; }

        public virtual AnalysisCode AnalysisCode => Link<AnalysisCode>(AnalysisCodeDbKey);
        public virtual string AnalysisCodeName => AnalysisCode?.Name;
    }

    public partial class AnalysisCodeMappingCollection : PersistentObjectCollection<AnalysisCodeMapping>
    {
        public static AnalysisCodeMappingCollection GetAnalysisCodeMappingCollectionForClassName(string className)
        {
            var c = new AnalysisCodeMappingCollection();
            c.Query.Filters.Add(new Filter("EntityClassName", className));
            return c;
        }
    }

    public partial class AnalysisCodeMappingCollectionFactory : CollectionFactory<AnalysisCodeMappingCollectionFactory, AnalysisCodeMappingCollection>
    {
        public virtual AnalysisCodeMappingCollection FetchForEntityInput(string className) =>
            AnalysisCodeMappingCollection.GetAnalysisCodeMappingCollectionForClassName(className);
    }

    /// <summary>An object whose AnalysisCodeN properties hold analysis code values.</summary>
    public partial interface IAnalysisCodedEntity
    {
        string GetAnalysisValueByPropertyName(string propertyName);
        bool SetAnalysisValueByPropertyName(string propertyName, string value);
        void ValidateAnalysisCodeValue(string propertyName);
        void ValidateAllAnalysisCodeValues();
    }

    /// <summary>Reads, writes and checks an entity's analysis code values against the codes
    /// mapped to its class (or a base class).</summary>
    internal static class AnalysisCoding
    {
        public static string Get(object entity, string property) => entity.GetType().GetProperty(property)?.GetValue(entity) as string;

        public static bool Set(object entity, string property, string value)
        {
            var p = entity.GetType().GetProperty(property);
            if (p == null || !p.CanWrite) return false;
            p.SetValue(entity, value);
            return true;
        }

        private static IEnumerable<AnalysisCodeMapping> Mappings(object entity)
        {
            for (var t = entity.GetType(); t != null && t != typeof(object); t = t.BaseType)
            {
                var found = AnalysisCodeMappingCollection.GetAnalysisCodeMappingCollectionForClassName(t.FullName).ToList();
                if (found.Count > 0) return found;
            }
            return Enumerable.Empty<AnalysisCodeMapping>();
        }

        public static void Validate(object entity, string property)
        {
            var mapping = Mappings(entity).FirstOrDefault(m => string.Equals(m.PropertyName, property, StringComparison.OrdinalIgnoreCase));
            if (mapping != null) Check(entity, mapping);
        }

        public static void ValidateAll(object entity)
        {
            foreach (var m in Mappings(entity)) Check(entity, m);
        }

        private static void Check(object entity, AnalysisCodeMapping mapping)
        {
            var value = Get(entity, mapping.PropertyName);
            var name = mapping.FriendlyPropertyName ?? mapping.PropertyName;
            if (string.IsNullOrEmpty(value))
            {
                if (mapping.IsMandatory) throw new global::Sage.Accounting.Exceptions.Common.PropertyIsMandatoryException("A value must be given for " + name + ".");
                return;
            }
            var code = mapping.AnalysisCode;
            if (code != null && !code.AllowOvertype && !code.Values.Any(v => string.Equals(v.Value, value, StringComparison.OrdinalIgnoreCase)))
                throw new global::Sage.Accounting.Exceptions.Common.AnalysisCodeValueDoesNotExistException("The value " + value + " does not exist for the analysis code " + code.Name + ".");
        }
    }

    /// <summary>An analysis code and the values it allows.</summary>
    [PersistentObject(TableName = "SYSAnalysisCode")]
    public partial class AnalysisCode : PersistableBusinessObject
    {
        private AnalysisCodeValues _values;

        public virtual string Name { get; set; }
        public virtual bool AllowOvertype { get; set; }
        public virtual AnalysisCodeValues Values => ChildList(ref _values, "SYSAnalysisCodeID");
    }

    [PersistentObject(TableName = "SYSAnalysisCodeValue")]
    public partial class AnalysisCodeValue : PersistableBusinessObject
    {
        public virtual DbKey SYSAnalysisCodeID { get; set; }
        public virtual string Value { get; set; }
    }

    public partial class AnalysisCodeValues : PersistentObjectCollection<AnalysisCodeValue>
    {
    }

    /// <summary>A memo note of an account or item.</summary>
    [PersistentObject(TableName = "SYSMemoNote")]
    public partial class SYSMemoNote : PersistableBusinessObject
    {
        public virtual DbKey ParentID { get; set; }
        public virtual string Kind { get; set; }
        public virtual string Note { get; set; }
        public virtual EnumAccountMemoType MemoType { get; set; }
        public virtual DateTime DateStamp { get; set; }
        public virtual bool IsActive { get; set; }
        public virtual string CreatedBy { get; set; }
    }

    public partial class SYSMemoNotes : PersistentObjectCollection<SYSMemoNote>
    {
        public virtual MemoNoteFactory MemoNoteFactory => new MemoNoteFactory(this);
    }

    /// <summary>Creates memo notes of the kind a memo collection holds.</summary>
    public partial class MemoNoteFactory
    {
        private readonly PersistentObjectCollection _owner;
        internal MemoNoteFactory(PersistentObjectCollection owner) { _owner = owner; }
        public virtual SYSMemoNote CreateNew() => (SYSMemoNote)Activator.CreateInstance(_owner.Owner.GetType());
    }

    /// <summary>A layout a document type can be printed with.</summary>
    [PersistentObject(TableName = "SYSDocumentLayoutVersion")]
    public partial class SYSDocumentLayoutVersion : PersistableBusinessObject
    {
        [Alias("SYSDocumentLayoutVersion")]
        public virtual DbKey SYSDocumentLayoutVersionID => PrimaryKey.GetDbKey();
        [Alias("SYSDocumentTypeID")]
        public virtual long DocumentTypeID { get; set; }
        public virtual string Name { get; set; }
        public virtual string Layout { get; set; }
        public virtual bool IsDefault { get; set; }
    }

    public partial class SYSDocumentLayoutVersions : PersistentObjectCollection<SYSDocumentLayoutVersion>
    {
    }

    /// <summary>Numbers new documents until they are given their real number.</summary>
    public static partial class TemporaryDocumentNumberManager
    {
        public static string GetNextTemporaryDocumentNumber() => "TMP" + DataStore.Next("TemporaryDocumentNo");
    }

    /// <summary>A nominal account as a list shows it.</summary>
    [PersistentObject(TableName = "NLNominalAccount")]
    public partial class NominalAccountView : View
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "NLNominalAccountID")]
        public virtual DbKey NLNominalAccountID => PrimaryKey.GetDbKey();
        [MetaDataField(ColumnName = "Reference")]
        public virtual string AccountNumber { get; set; }
        [MetaDataField(ColumnName = "Name")]
        public virtual string AccountName { get; set; }
        [MetaDataField(ColumnName = "CostCentreCode")]
        public virtual string AccountCostCentre { get; set; }
        [MetaDataField(ColumnName = "DepartmentCode")]
        public virtual string AccountDepartment { get; set; }
        [MetaDataField(ColumnName = "NominalAccountType")]
        public virtual NominalLedger.NominalAccountTypeEnum NominalAccountType { get; set; }
        public virtual string AccountType => NominalAccountType.ToString();
        public virtual string ReportCategoryDescription { get; set; }
    }

    public partial class NominalAccountViews : PersistentObjectCollection<NominalAccountView>
    {
    }
}

namespace Sage.Accounting.Common.Enums
{
    public enum DocumentTypeEnum
    {
        SalesOrder = 0, SalesInvoice = 1, PurchaseOrder = 2, PurchaseInvoice = 3, CustomerStatement = 4, SalesCreditNotes = 5,
        CustomerDebtorsLetters = 6, SalesDespatchNotes = 7, SalesQuotations = 8, PurchaseCreditNotes = 9, PurchaseRemittance = 10,
        PurchaseReturn = 11, SalesProforma = 12, SOPOrderAcknowledgement = 16, SalesReturns = 17, Invoice = 1, CreditNote = 5,
    }
}
