/*
 * Plain field-only models carry database connection settings: base credentials and server options,
 * an extended form that adds company, owner and per-module data sources, and a module and
 * data-source pair.
 */
using System.Collections.Generic;
using System.Security;

namespace Prilelia.Sage1000.UI.Models
{
  public class DBConnectionModel
  {
    public string UserName;
    public SecureString Password;
    public string Server;
    public string Database;
    public bool IntegratedSecurity;
    public bool SavePassword;
    public bool MultiSubnetFailover;
  }

  public class ExtDBConnectionModel : DBConnectionModel
  {
    public bool UseMasterConnection;
    public string SelectedCompany;
    public string SQLOwner;
    public List<string> AvailableModules;
    /// <summary>
    /// Matched to AvailableModules by module name when loaded, so a module with no entry gets an
    /// empty data source.
    /// </summary>
    public List<ModuleConfiguration> ModulesConfigurations;
  }

  public class ModuleConfiguration
  {
    public string Module;
    public string DataSource;

    public ModuleConfiguration()
    {
    }
    public ModuleConfiguration(string module, string dataSource)
    {
      Module = module;
      DataSource = dataSource;
    }
  }
}
