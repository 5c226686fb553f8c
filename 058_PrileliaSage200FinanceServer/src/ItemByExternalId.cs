/*
 * Links Sage objects to identifiers from an external system through a configurable column. The
 * column name comes from the DTO's ExternalIDFieldName or, failing that, from the system key named
 * by KeyName. GetExistingItem pairs that column with the DTO's SourceId and calls the subclass's
 * Find to locate a matching Sage object. It wraps all three in an ExternalIdResult, which
 * SaveExternalId later uses to write the identifier into the column. GetExternalId reads the
 * column back for PopulateExternalId and ValidExternalId. ValidationRequired gates lookup and
 * saving but not reading.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types.DAO;
using Sage.ObjectStore;
using System;

namespace Prilelia.Sage200.Finance.Server
{
    /// <summary>
    /// Outcome of an external-id lookup; SageObject has a public setter, so a caller can attach a
    /// different object before saving.
    /// </summary>
    public class ExternalIdResult<TItem> where TItem : IMetaDataObject
    {
        internal ExternalIdResult(TItem sageItem, string columnName, string externalId)
        {
            SageObject = sageItem;
            ColumnName = columnName;
            ExternalId = externalId;
        }

        public TItem SageObject { get; set; }
        public string ColumnName { get; private set; }
        public string ExternalId { get; private set; }

        /// <summary>
        /// True when both column and identifier are non-blank, whether or not an object was found.
        /// </summary>
        public bool IsConfigure()
        {
            return !string.IsNullOrWhiteSpace(ColumnName) && !string.IsNullOrWhiteSpace(ExternalId);
        }
    }

    public abstract class ItemByExternalId<T> : IItemByExternalId<T>, IReset where T : IMetaDataObject
    {
        private ISystemKeyDAO _systemKeyDao;
        public abstract string KeyName { get; }

        public abstract T Find(string columnName, string externalIdValue);

        protected ItemByExternalId(ISystemKeyDAO systemKeyDao)
        {
            _systemKeyDao = systemKeyDao ?? throw new ArgumentNullException("systemKeyDao");
        }

        public bool ValidationRequired { get; set; }

        public virtual void Reset()
        {
        }

        public void PopulateExternalId(T sageObject, BusinessDTO dto)
        {
             dto.SourceId = GetExternalId(sageObject, dto);
        }

        public ExternalIdResult<T> GetExistingItem(BusinessDTO dto)
        {
            string externalId = null;
            T objectFound = default(T);

            var columnName = GetExternalIdFromDTO(dto);

            // Lookup happens only when ValidationRequired is set and either the system keys table
            // exists or the DTO names a column; otherwise the result carries a null column and
            // identifier.
            if (ValidationRequired && (_systemKeyDao.SystemKeysTableExists() || !string.IsNullOrWhiteSpace(columnName)))
            {
                // GetExternalIdFromDTO returns null or a non-blank name, so the system key is
                // consulted only when the DTO named no column.
                if (columnName == null)
                    columnName = GetExternalIdColumnName(dto);

                if (!string.IsNullOrWhiteSpace(columnName))
                {
                    // A blank SourceId skips Find, leaving objectFound at its default.
                    externalId = Convert.ToString(dto.SourceId);
                    if (!string.IsNullOrWhiteSpace(externalId))
                    {
                        objectFound = Find(columnName, externalId);
                    }
                }
            }

            return new ExternalIdResult<T>(objectFound, columnName, externalId);
        }

        protected string GetExternalIdFromDTO(BusinessDTO dto)
        {
            // If there is an externalIdField specified, trust the intention that the field is the correct field (as client programmers should know best)
            if (!String.IsNullOrWhiteSpace(((IExternalObjectDetails)dto).ExternalIDFieldName))
                return ((IExternalObjectDetails)dto).ExternalIDFieldName;

            return null;
        }

        protected virtual string GetExternalIdColumnName(BusinessDTO dto)
        {
            return _systemKeyDao.GetKeyValue(KeyName);
        }

        public bool SaveExternalId(ExternalIdResult<T> value)
        {

            if (!ValidationRequired)
                return false;

            if (value == null)
                return false;

            var sageObject = value.SageObject;

            if (sageObject == null)
                return false;

            var externalId = value.ExternalId;
            var columnName = value.ColumnName;

            // Writes only when the column exists among the object's fields.
            if (!string.IsNullOrWhiteSpace(externalId) && !string.IsNullOrWhiteSpace(columnName) && sageObject.Fields.FindItemByColumnName(columnName) != null)
            {
                // Both sides are compared as strings with null treated as empty; a stored "A1"
                // against "A1" returns false, against "B2" it is overwritten and returns true.
                if ((Convert.ToString(sageObject.Fields[columnName].Value) ?? System.String.Empty) != (externalId ?? System.String.Empty))
                {
                    sageObject.Fields[columnName].Value = externalId;
                    return true;
                }
            }

            return false;
        }

        public string GetExternalId(T sageObject, BusinessDTO dto)
        {
            var columnName = GetExternalIdFromDTO(dto);

            // Only a column named on the DTO is read; with none, the result is null whether or not
            // the system keys table exists.
            if (_systemKeyDao.SystemKeysTableExists() || !string.IsNullOrWhiteSpace(columnName))
            {
                // If there is an externalIdField specified, trust the intention that the field is the correct field (as client programmers should know best)
                if (!string.IsNullOrWhiteSpace(columnName))
                {
                    object value;
                    try { 
                        // Reads through the field's property descriptor first, falling back to the
                        // stored field value if that throws.
                        value= ((Sage.ObjectStore.Field)sageObject.Fields[columnName]).PropertyDescriptor.GetValue(sageObject);
                    }
                    catch (Exception)
                    {
                        value = sageObject.Fields[columnName].Value;
                    }
                    if (value != null)
                        return value.ToString();
                }
            }
            return null;
        }

        public bool ValidExternalId(T sageObject, BusinessDTO dto)
        {
            // A missing or blank SourceId is accepted before any field is read.
            if (dto.SourceId == null || string.IsNullOrWhiteSpace(dto.SourceId.ToString()))
                return true; // not supplied is always OK

            var val = GetExternalId(sageObject, dto);
            // Trailing spaces are ignored on both sides, so "ABC  " matches "ABC"; a blank stored
            // value fails.
            if (String.IsNullOrWhiteSpace(val) || (val.TrimEnd() ?? "") != (dto.SourceId.ToString().TrimEnd() ?? ""))
                return false;

            return true;
        }
    }
}
