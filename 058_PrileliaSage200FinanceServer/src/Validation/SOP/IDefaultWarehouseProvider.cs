using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP {
    /* 
     * interface to resolve the default warehouse used in sales orders etc
     */
    public interface IDefaultWarehouseProvider : IReset {
        //get the default warehouse, no coalesce parameter so could
        //potentially be null if not yet resolved 
        string GetDefaultWarehouse();
        //same as above but if the value is null return the coalesce 
        string GetDefaultWarehouse(string warehouseInCaseNull);
    }
}
