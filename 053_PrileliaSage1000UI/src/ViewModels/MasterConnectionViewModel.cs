/*
 * View model for the master connection that supplies the company list. Loading asks the service
 * for master settings and copies them into the base view model's properties. Saving casts the args
 * to DBConnectionParametersArgs and passes them to SaveMasterConnectionSettings.
 * ConnectionViewModel owns one instance, sets its service and reacts to its SaveCompleted event.
 */
using System;
using System.Threading.Tasks;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage1000.UI.Models;
using Prilelia.Sage1000.UI.Services;

namespace Prilelia.Sage1000.UI.ViewModels
{
  public class MasterConnectionViewModel : BaseConnectionViewModel<DBConnectionModel>
  {
    public MasterConnectionViewModel()
    {
      Header = "Enter Master connection details";
    }
    protected override Func<TaskServiceArgs, Task<DBConnectionModel>> LoadConnectionTask =>
      (async serviceArgs =>
      {
        var connectionSettings = await Sage1000ConnectionService.GetMasterConnectionSettings(serviceArgs);
        CopyFromServiceResult(connectionSettings);
        AsyncAdornerStatusViewModel.CommandLoadingText = "Loading companies";

        return connectionSettings;
      });

    protected override Func<TaskServiceArgs, Task> SaveConnectionTask =>
      (async serviceArgs =>
      {
        await Sage1000ConnectionService.SaveMasterConnectionSettings((DBConnectionParametersArgs)serviceArgs);
      });

    protected override void CopyFromServiceResult(DBConnectionModel res)
    {
      base.CopyFromServiceResult(res);
    }
  }

}
