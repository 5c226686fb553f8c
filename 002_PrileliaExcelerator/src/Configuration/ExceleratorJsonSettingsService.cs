/*
 * Points the JSON file settings store at the Prilelia\Excelerator folder under roaming application
 * data. BrowseSettingsService narrows it to a BrowseSettings subfolder there, and each settings id
 * becomes a file in that folder.
 */
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Interfaces;
using Newtonsoft.Json;
using System;
using System.IO;

namespace Prilelia.Excelerator.Configuration
{
    public class ExceleratorJsonSettingsService : JsonFileSettingsService
    {

        protected string SubPath { get; private set; } = "\\Prilelia\\Excelerator\\";

        protected string RoamingOptionPath
        {
            get
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + SubPath;
            }
        }

        protected override string SettingsFolder { get { return this.RoamingOptionPath; } }
    }

    public class BrowseSettingsService : ExceleratorJsonSettingsService, IBrowseSettingsService
    {
        protected override string SettingsFolder
        {
            get
            {
                // With roaming data at R, this gives R\Prilelia\Excelerator\BrowseSettings.
                return Path.Combine(this.RoamingOptionPath, "BrowseSettings");
            }
        }

    }
}
