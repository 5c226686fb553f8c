using System.Collections.Generic;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types.Browse;

namespace Prilelia.Sage200.Finance.Server.Master
{
    /// <summary>
    /// Supplies methods to return lists of business DTO objects. The DTOS will only contain 
    /// the data as specified by DataServiceArgs
    /// </summary>
    public interface IMasterDAO<TDTO> where TDTO : MasterDTO
    {
        /// <summary>
        /// Fetches a list of DTOs based on the MasterDataServiceArgs and its subclasses
        /// </summary>
        /// <param name="masterDataServiceArgs">Controls the properties of the list</param>
        /// <returns>List&lt;DTO&gt;</returns>
        List<TDTO> GetDTOs(MasterDataServiceArgs masterDataServiceArgs);

        /// <returns>A Sage object for given code. This does not have to be a PersistentObject</returns>
        object GetSageObjectForCode(string code);
    }
}
