/*
 * Serves as the base for DAOs that turn Sage objects into master-data DTOs. GetDTOs first checks
 * that the module allows enquiries, then takes one of two paths. If codes are listed, it fetches
 * each one in turn, honouring cancellation and reporting progress. Otherwise it converts every
 * object in the collection. Subclasses supply the three abstract members that fetch one object,
 * fetch the collection and map an object to a DTO.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types.DAO;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types.Browse;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;

namespace Prilelia.Sage200.Finance.Server.Master
{
    public abstract class MasterDAO<TDTO> : SageDAOBase, IMasterDAO<TDTO> where TDTO : MasterDTO
    {

        #region Members

        protected readonly IModuleAccessCheck ModuleAccessCheck;

        #endregion

        #region Constructor

        protected MasterDAO(IDAOServiceAggregate daoServiceAggregate, IModuleAccessCheck moduleAccessCheck)
            : base(daoServiceAggregate)
        {

            // Failing here, rather than later, means GetDTOs can call ModuleAccessCheck without a
            // null test.
            ModuleAccessCheck = moduleAccessCheck ?? throw new ArgumentNullException("moduleAccessCheck");

        }

        #endregion

        #region Interface Implementation

        public List<TDTO> DownloadDTO(MasterDataServiceArgs masterDataServiceArgs)
        {

            return null;
        }


        public List<TDTO> GetDTOs(MasterDataServiceArgs masterDataServiceArgs)
        {

            //First check security permissions

            if (!ModuleAccessCheck.CanEnquire())
            {
                // The permission check runs before either path, so a caller without enquiry rights
                // gets no data at all.
                throw new Sage200AccessException("You cannot view account details..");
            }

            //If the calling method requests specific Codes, then return these
            if (masterDataServiceArgs.GetTheseCodes != null)
            {
                // An empty, non-null code list returns an empty list and never reaches the
                // full-collection path.
                List<TDTO> cancelledList = new List<TDTO>();
                int counter = 1;

                foreach (var key in masterDataServiceArgs.GetTheseCodes)
                {

                    // Cancellation is checked before each fetch, so the DTOs built so far are
                    // returned with WasCancelled set.
                    if (masterDataServiceArgs.Token.IsCancellationRequested)
                    {
                        masterDataServiceArgs.WasCancelled = true;
                        break;
                    }

                    var sageObject = GetSageObjectForCode(key.ToString());

                    // The counter starts at 1 and rises once per key, whether or not the code was
                    // found, so progress fires whenever it hits 5, 10, 15 and so on.
                    counter += 1;


                    // A code with no Sage object is skipped and adds nothing to the list.
                    if (sageObject != null)
                    {
                        cancelledList.Add(CreateDTOFromSageObject(sageObject, masterDataServiceArgs.DownloadOptions));
                    }

                    if (counter % 5 == 0)
                        masterDataServiceArgs.ProgressAction?.Invoke(string.Format("{0} records read", counter));

                }

                return cancelledList;
            }

            //Iterate through all objects, and return a fully populated collection of DTO objects
            var sageObjects = GetSageCollectionObject();
            var resultSet = new List<TDTO>();
            // This path has no cancellation check and no progress reports.
            foreach (var sageObject in sageObjects)
            {
                resultSet.Add(CreateDTOFromSageObject(sageObject, masterDataServiceArgs.DownloadOptions));
            }

            return resultSet;
        }




        protected abstract TDTO CreateDTOFromSageObject(object sageObject, DownloadOptions downloadOptions);

        public abstract object GetSageObjectForCode(string code);

        public abstract IMetaDataObjectCollection GetSageCollectionObject();

        #endregion

    }
}
