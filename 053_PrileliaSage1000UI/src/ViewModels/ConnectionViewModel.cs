/*
 * View models for the main Sage database connection screen, which can take its company list from a
 * separate master database. ConnectionViewModel owns a MasterConnectionViewModel, gives it the
 * same connection service, and reloads companies whenever the master raises SaveCompleted while
 * UseMasterConnection is on. Loading fills the base settings, the use-master flag, the company,
 * the owner and one ModulesDataSource per available module, then loads master settings and
 * companies if the flag is set. Saving builds an ExtDBConnectionModel back from those properties.
 * Status messages are grouped under two keys so that company-load errors and use-master errors can
 * be cleared separately.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Controls;
using System.Windows.Input;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage1000.UI.Models;
using Prilelia.Sage1000.UI.Services;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Models;

namespace Prilelia.Sage1000.UI.ViewModels
{
  public class ConnectionViewModel: BaseConnectionViewModel<ExtDBConnectionModel>
  {
    private AsyncCommand _useMasterCommand;
    private ISage1000ConnectionService _sage1000ConnectionService;
    private bool _useMasterConnection;
    private string _companyDescription;
    private IDDescriptionViewModel _selectedCompanyVM;
    private string _selectedCompany;
    private ObservableCollection<IDDescriptionViewModel> _companyList;
    private string _SQLOwner;

    /// <summary>
    /// These keys group status messages so each group can be cleared on its own.
    /// </summary>
    protected readonly string UseMasterCommandTestProperty = "UseMasterCommandProperty";
    protected readonly string LoadCompaniesProperty = "LoadCompaniesProperty";
    public MasterConnectionViewModel MasterConnectionViewModel { get; set; } =new MasterConnectionViewModel(){Header= "Enter the connection details to where the ExcelCompanies table is"};

    public StandardAdvancedConnectionSettings StandardAdvancedConnectionSettings { get; set; } =new StandardAdvancedConnectionSettings();

    public ObservableCollection<ModulesDataSource> ModuleDataSources { get; set; } = new ObservableCollection<ModulesDataSource>(); 

    public ConnectionViewModel()
    {
      Header = "Enter the Sage database connection details";
      // Each master SaveCompleted runs OnMasterSaved, which refreshes companies only when
      // UseMasterConnection is set.
      MasterConnectionViewModel.SaveCompleted += OnMasterSaved;

    }

    private async void OnMasterSaved(object sender, EventArgs e)
    {
      if (UseMasterConnection)
        await LoadCompanyList();
    }

    public ICommand UseMasterCommand
    {
      get
      {
        // The command is created once, on first read, and the lambda refers to _useMasterCommand
        // itself, which is already assigned by the time the command runs.
        if (_useMasterCommand == null)
        {
          var cancelCommand = new CancelCommand();
          _useMasterCommand = new AsyncCommand(
            execute: async param =>
                     {
                       AsyncAdornerStatusViewModel.SetupBeforeCommandRun(_useMasterCommand, cancelCommand);
                       AsyncAdornerStatusViewModel.CommandLoadingText = "Saving - please wait";
                       // do save of useMaster
                       await Sage1000ConnectionService.SaveUseMasterSettings(new UseMasterParametersArgs(UseMasterConnection));
                       ClearStatusList();
                       if (UseMasterConnection)
                       {
                         await LoadMasterSettings();
                         // When the loaded master settings lack mandatory fields, the option is
                         // turned back off with a message asking for the master settings first.
                         if (!MasterConnectionViewModel.IsMandatoryFieldsValid)
                         {
                           AdjustStatusList(UseMasterCommandTestProperty, 
                            new List<ValidationResult>(new ValidationResult[]{new ValidationResult(false,"You need to complete the master database settings first" )}));
                           UseMasterConnection = false;
                         }
                       }

                       AsyncAdornerStatusViewModel.ShowAdorner = false;
                     });
        }
        return _useMasterCommand;
      }
    }

    public override ISage1000ConnectionService Sage1000ConnectionService
    {
      get => _sage1000ConnectionService;
      set
      {
        _sage1000ConnectionService = value;
        // Setting the service also hands it to the master view model, so both call the same
        // service instance.
        MasterConnectionViewModel.Sage1000ConnectionService = value;
      }
    }


    /// <summary>
    /// Master settings load before companies because LoadCompanyList builds its args from the
    /// master model.
    /// </summary>
    private async Task LoadMasterSettings()
    {
      ClearStatusList();
      AsyncAdornerStatusViewModel.CommandLoadingText = "Loading Master - please wait";
      await MasterConnectionViewModel.LoadConnectionSettings();
      await LoadCompanyList();

    }


    protected override Func<TaskServiceArgs, Task<DBConnectionModel>> LoadConnectionTask =>
      (async serviceArgs =>
       {
         AsyncAdornerStatusViewModel.CommandLoadingText = "Loading settings";
         var res = await Sage1000ConnectionService.GetConnectionSettings(serviceArgs);
         // A null result skips both copying and master loading, and the null is still returned.
         if(res != null)
         {
           CopyFromServiceResult(res);
           if(UseMasterConnection)
             await LoadMasterSettings();
         }

         return res;
       });

    protected override void CopyFromServiceResult(DBConnectionModel resTmp)
    {
      base.CopyFromServiceResult(resTmp);
      // The cast relies on the model being the ExtDBConnectionModel from GetConnectionSettings,
      // and any other DBConnectionModel would throw InvalidCastException.
      var res = (ExtDBConnectionModel) resTmp;
      UseMasterConnection = res.UseMasterConnection;
      SelectedCompany = res.SelectedCompany;
      SQLOwner = res.SQLOwner;
      // Adds one row per available module. For example, modules A and B with only A configured as
      // X give rows (A, X) and (B, empty), and configurations for unlisted modules are dropped.
      foreach (var module in res.AvailableModules)
      {
        var dataSource = string.Empty;
        var config = res.ModulesConfigurations.FirstOrDefault(x => x.Module == module);
        if(config!=null)
        {
          dataSource = config.DataSource;
        }
        ModuleDataSources.Add( new ModulesDataSource(module, dataSource));
      }

      RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("ModuleDataSources"));
    }

    protected override Func<TaskServiceArgs, Task> SaveConnectionTask =>
      (async serviceArgs =>
      {
        // The cast requires callers to pass DBConnectionParametersArgs, and a plain
        // TaskServiceArgs would throw.
        await Sage1000ConnectionService.SaveConnectionSettings((DBConnectionParametersArgs)serviceArgs);
      });

    public override ExtDBConnectionModel CreateDbModel()
    {
      var model = base.CreateDbModel();
      model.UseMasterConnection = UseMasterConnection;
      model.SelectedCompany = SelectedCompany;
      // A fresh list is built on each call, mirroring ModuleDataSources row for row.
      model.ModulesConfigurations = new List<ModuleConfiguration>();
      model.SQLOwner = SQLOwner;
      foreach (var source in ModuleDataSources)
      {
        model.ModulesConfigurations.Add(new ModuleConfiguration(source.moduleName,source.DataSource));
      }
      return model;
    }

    public bool UseMasterConnection
    {
      get => _useMasterConnection;
      set => SetPropertyValue( value, ref _useMasterConnection);
    }

    protected async Task LoadCompanyList()
    {
      // Companies are fetched with the master connection model here, whichever connection the
      // screen otherwise uses.
      await RunMonitoredAsyncBeforeWindow(async serviceArgs =>
      {
        AsyncAdornerStatusViewModel.CommandLoadingText = "Loading companies - please wait";
        var companies = await Sage1000ConnectionService.GetCompanies((DBConnectionParametersArgs)serviceArgs);
        // Both status groups are cleared before new messages are added, so errors from an earlier
        // attempt go away even when this load succeeds.
        ClearFromStatusList(UseMasterCommandTestProperty);
        ClearFromStatusList(LoadCompaniesProperty);

        CompanyList.Clear();
        foreach (var company in companies)
        {
          CompanyList.Add(new IDDescriptionViewModel(company.Id, company.Description));
        }

        AdjustStatusList(LoadCompaniesProperty, CreateValidationResultsFromErrorList(serviceArgs.ValidationResults));
        // With the master in use, any error adds the master-details hint and the saved company is
        // not reselected.
        if (UseMasterConnection && HasErrors)
        {
          AdjustStatusList(UseMasterCommandTestProperty,
            new List<ValidationResult>(new ValidationResult[]
            {new ValidationResult(false, "Please check your master connection details")}));
        }
        else
        {
          // Restores the saved company by Id, and if it is not in the list the current selection
          // is left unchanged.
          var companyVM = CompanyList.Where(x => x.Id == SelectedCompany).FirstOrDefault();
          if (companyVM != null)
            SelectedCompanyVM = companyVM;
        }
      }, new DBConnectionParametersArgs(MasterConnectionViewModel.CreateDbModel()));
    }

    public string CompanyDescription
    {
      get => _companyDescription;
      set => SetPropertyValue( value, ref _companyDescription);
    }

    public IDDescriptionViewModel SelectedCompanyVM
    {
      
      get => _selectedCompanyVM;
      set
      {
        SetPropertyValue( value, ref _selectedCompanyVM);
        // Null clears only the reference, and SelectedCompany and CompanyDescription keep their
        // last values.
        if (_selectedCompanyVM == null)
          return;
        SelectedCompany = _selectedCompanyVM.Id;
        CompanyDescription = _selectedCompanyVM.Description;
      }
    }

    public string SelectedCompany
    {
      get => _selectedCompany;
      set => SetPropertyValue( value, ref _selectedCompany);
    }

    public ObservableCollection<IDDescriptionViewModel> CompanyList
    {
      // Never returns null, because a null assignment is replaced by a new empty collection on the
      // next read.
      get { return _companyList ??= new ObservableCollection<IDDescriptionViewModel>(); }
      set => SetPropertyValue( value, ref _companyList);
    }


    public string SQLOwner { get => _SQLOwner; 
      set => SetPropertyValue( value, ref _SQLOwner); }
  }

  public class StandardAdvancedConnectionSettings : BaseViewModel
  {
  }

  /// <summary>
  /// One editable row per module pairs the module name with its chosen data source, and
  /// CreateDbModel turns each row into a ModuleConfiguration.
  /// </summary>
  public class ModulesDataSource : BaseViewModel
  {
    private string _moduleName;
    private string _DataSource;

    public ModulesDataSource()
    {

    }

    public ModulesDataSource(string modName, string dsource)
    {
      moduleName = modName;
      DataSource = dsource;
    }
    public string moduleName
    {
      get => _moduleName;
      set => SetPropertyValue( value, ref _moduleName);
    }

    public string DataSource
    {
      get => _DataSource;
      set => SetPropertyValue( value, ref _DataSource);
    }
  }

  public class IDDescriptionViewModel: BaseViewModel
  {
    private string _id;
    private string _description;

    public IDDescriptionViewModel()
    {
      
    }

    /// <summary>
    /// This constructor assigns the backing fields directly rather than through the property
    /// setters.
    /// </summary>
    public IDDescriptionViewModel(string id, string description)
    {
      _id = id;
      _description = description;
    }
    public string Id
    {
      get => _id;
      set => SetPropertyValue( value, ref _id);
    }

    public string Description
    {
      get => _description;
      set => SetPropertyValue( value, ref _description);
    }
  }
}
