/*
 * Stores the CRM connection settings (service URL, user name, password and a connector flag) as
 * user-scoped entries in a named application options section. Each read and write first loads the
 * section and adds any missing entries, so every key lookup finds an element. SaveSettings writes
 * all four values, encrypting the password, and marks the cached settings stale. ReadSettings
 * keeps one DTO per instance and reloads it only when it is missing or stale.
 */
using Prilelia.Excelerator.Configuration;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Microsoft.VisualBasic.CompilerServices;
using System;

namespace Prilelia.Excelerator.Sage200.Standard.CRM
{
    public class CrmSettings : ICRMSettings
    {
        /// <summary>
        /// Passed to DataProtection as extra key material; a stored password encrypted under a
        /// different key cannot be decrypted, and ReadSettings then yields an empty password.
        /// </summary>
        private const string SaveEncryptKey = "PLACEHOLDER_ENTROPY_KEY";

        private string ApplicationName
        {
            get
            {
                return "Sage200CRMSettings";
            }
        }

        private CRMSettingsDTO _crmSettingDto;
        /// <summary>
        /// Set by SaveSettings so that the next ReadSettings on this instance reloads from storage
        /// instead of returning the cached DTO.
        /// </summary>
        private bool _isChanged;

        public bool SaveSettings(CRMSettingsDTO crmSettingsDto)
        {
            var optionsConfigurationService = CreateApplicationSection();
            optionsConfigurationService.Keys["CRMServiceUrl"].KeyValue = crmSettingsDto.URL;
            optionsConfigurationService.Keys["UserName"].KeyValue = crmSettingsDto.UserName;
            optionsConfigurationService.Keys["Password"].KeyValue = new DataProtection() { Key = SaveEncryptKey }.Protect(crmSettingsDto.Password);
            // Written as the boolean's text, e.g. True, which ConvertToBoolean reads back as true.
            optionsConfigurationService.Keys["UseConnector"].KeyValue = Conversions.ToString(crmSettingsDto.UseConnector);
            Save(optionsConfigurationService);
            _isChanged = true;
            return true;
        }

        public CRMSettingsDTO ReadSettings()
        {
            if (_crmSettingDto == null || _isChanged)
            {
                // The existing DTO is updated in place, so callers already holding it see the
                // reloaded values.
                if (_crmSettingDto == null)
                    _crmSettingDto = new CRMSettingsDTO();

                var applicationOptionsSection = CreateApplicationSection();
                _crmSettingDto.URL = applicationOptionsSection.Keys["CRMServiceUrl"].KeyValue;
                _crmSettingDto.UserName = applicationOptionsSection.Keys["UserName"].KeyValue;
                _crmSettingDto.UseConnector = GetBooleanValue("UseConnector");
                // A blank stored password leaves Password untouched: null on a first read, or the
                // earlier value on a reload. A value that fails to decrypt, e.g. one written by
                // another Windows user, becomes an empty string.
                if (!string.IsNullOrWhiteSpace(applicationOptionsSection.Keys["Password"].KeyValue))
                    try
                    {
                        _crmSettingDto.Password = new DataProtection() { Key = SaveEncryptKey }.UnProtect(applicationOptionsSection.Keys["Password"].KeyValue);
                    }
                    catch (Exception)
                    {
                        _crmSettingDto.Password = string.Empty;
                    }

                _isChanged = false;
            }
            return _crmSettingDto;
        }

        private ApplicationOptionsSection CreateApplicationSection()
        {
            var optionsConfigurationService =
                new OptionsConfigurationService<ApplicationOptionsSection>(ApplicationName);
            var config = optionsConfigurationService.GetConfig();
            // The null checks show that the Keys indexer gives null for an absent key, so each of
            // the four entries is added on demand; otherwise the KeyValue accesses would throw on
            // a fresh configuration.
            if (config.Keys["CRMServiceUrl"] == null)
                config.Keys.Add(new ApplicationElement
                {
                    Key = "CRMServiceUrl",
                    Description = "CRM service Url",
                    Scope = OptionScopeEnum.User,
                    ValueType = OptionValueType.String
                });
            if (config.Keys["UserName"] == null)
                config.Keys.Add(new ApplicationElement
                {
                    Key = "UserName",
                    Description = "User name",
                    Scope = OptionScopeEnum.User,
                    ValueType = OptionValueType.String
                });
            if (config.Keys["Password"] == null)
                config.Keys.Add(new ApplicationElement
                {
                    Key = "Password",
                    Description = "Password",
                    Scope = OptionScopeEnum.User,
                    ValueType = OptionValueType.String
                });
            if (config.Keys["UseConnector"] == null)
                config.Keys.Add(new ApplicationElement
                {
                    Key = "UseConnector",
                    Description = "Use CRM Connector",
                    Scope = OptionScopeEnum.User,
                    ValueType = OptionValueType.Boolean
                });
            return config;
        }

        public void Save(ApplicationOptionsSection item)
        {
            // Writes the whole section through a new service for the same application name.
            new OptionsConfigurationService<ApplicationOptionsSection>(ApplicationName).SaveConfig(item);
        }

        public ApplicationOptionsSection Options
        {
            // Each read rebuilds the section from storage.
            get { return CreateApplicationSection(); }
            set { }
        }

        public bool GetBooleanValue(string key)
        {
            var value = Options.Keys[key].KeyValue;
            return ConvertToBoolean(value);
        }

        private bool ConvertToBoolean(string value)
        {
            // Blank or null means false. Otherwise the trimmed, upper-cased text must be TRUE or
            // Y, so " y " and "True" give true while "1" or "yes" give false.
            if (string.IsNullOrWhiteSpace(value))
                return false;
            value = value.Trim().ToUpper();
            return value == "TRUE" || value == "Y";
        }
    }
}
