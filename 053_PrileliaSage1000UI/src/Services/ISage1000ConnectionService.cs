/*
 * Declares the async contract the connection view models use to test, load and save the main and
 * master database settings and to fetch the company list. It also declares the argument types,
 * based on TaskServiceArgs, that carry either a connection model or the use-master flag into those
 * calls.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage1000.UI.Models;
using Prilelia.Sage1000.UI.ViewModels;

namespace Prilelia.Sage1000.UI.Services
{
  public class DBConnectionParametersArgs : TaskServiceArgs
  {
    public DBConnectionModel ConnectionParams;

    public DBConnectionParametersArgs(DBConnectionModel connParams)
    {
      ConnectionParams = connParams;
    }

    /// <summary>
    /// This overload forwards a cancellation token to the base args, while the other constructor
    /// uses the base's parameterless constructor.
    /// </summary>
    public DBConnectionParametersArgs(DBConnectionModel connParams, System.Threading.CancellationToken token) : base(token)
    {
      ConnectionParams = connParams;
    }
  }

  public class UseMasterParametersArgs : TaskServiceArgs
  {
    public bool UseMasterConnection;
    public UseMasterParametersArgs(bool useMaster)
    {
      UseMasterConnection = useMaster;
    }

  }

  public interface ISage1000ConnectionService
  {
    Task<DBConnectionParametersArgs> TestConnection(DBConnectionParametersArgs testConnectionArgs);

    Task<ExtDBConnectionModel> GetConnectionSettings(TaskServiceArgs serviceArgs);

    /// <summary>
    /// Called with the master connection model, and the caller reads any problems from the args'
    /// ValidationResults afterwards.
    /// </summary>
    Task<List<IDDescriptionViewModel>> GetCompanies(DBConnectionParametersArgs serviceArgs);

    Task<DBConnectionModel> GetMasterConnectionSettings(TaskServiceArgs serviceArgs);

    Task SaveUseMasterSettings(UseMasterParametersArgs serviceArgs);
    Task SaveConnectionSettings(DBConnectionParametersArgs serviceArgs);

    Task SaveMasterConnectionSettings(DBConnectionParametersArgs serviceArgs);
  }
}
