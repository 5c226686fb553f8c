using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server
{
    /// <summary>
    /// Ties Sage objects to external record ids, kept in user fields together with a module id.
    /// </summary>
    public interface IItemByExternalId<T> :IReset where T : IMetaDataObject
    {
        /// <summary>
        /// Finds a record for the given value. 
        /// using the passed in param to query the db
        /// </summary>
        T Find(string columnName, string value);
        
        /// Uses the passed in DTO to write a query against
        /// existing objects. PrileliaCRMModuleId, ExternalId are added
        /// to the where clause.
        /// <since>v3.0.100</since>
        ExternalIdResult<T> GetExistingItem(BusinessDTO dto);

        /// <summary>
        /// Uses the passed in ExternalIdResult to save the External Id if there is one.
        /// If UserFields.Fields.Count is greater then one record
        /// </summary>
        /// <since>v3.0.100</since>
        bool SaveExternalId(ExternalIdResult<T> value);

        /// <summary>
        /// Populates the External Id on the sageObject with the value from the dto
        /// <see cref="UserFields.Fields"/>
        /// </summary>
        /// <since>v3.0.100</since>
        void PopulateExternalId(T sageObject, BusinessDTO dto);

        /// <summary>
        /// Gets the External Id from the DTO and validates that the CRMModuleId matches
        /// <see cref="UserFields.PrileliaCRMModuleId"/>
        /// </summary>
        /// <since>v3.0.100</since>
        string GetExternalId(T sageObject, BusinessDTO dto);
        /// <summary>
        /// Checks the External Id of the sage object matches the one in the DTO.
        /// <see cref="ExternalId.PrileliaCrmModuleName"/>
        /// </summary>
        /// <since>v3.0.100</since>
        bool ValidExternalId(T sageObject, BusinessDTO dto);
        
        /// <summary>
        /// Holds the value of whether or not validation should or shouldn't
        /// be performed during create/updates. Should only be set for Create
        /// Update functionality.
        /// </summary>
        bool ValidationRequired { get; set; }
    }
}
