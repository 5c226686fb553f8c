/*
 * Defines the configuration section for one application's options: a keyed collection of
 * ApplicationElement entries, a template path element and a file-save element, all backed by the
 * ConfigurationSection property bag. CopyFrom pulls values from another section into this one. It
 * copies the template path's text fields, then copies or blanks the save-to-file settings, then
 * merges or replaces the key collection depending on RemoveAllKeys. ApplicationName exposes the
 * section's configured name.
 */
using System;
using System.Xml;
using System.ComponentModel;
using System.Configuration;
using Microsoft.VisualBasic.CompilerServices;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Configuration
{
    public class ApplicationOptionsSection : ConfigurationSection, INotifyPropertyChanged, ICopyFromAble<ApplicationOptionsSection>
    {
        /// <summary>
        /// Refreshed with the bag's collection on every read of Keys.
        /// </summary>
        private ApplicationKeys _keys;
        /// <summary>
        /// Starts true, so by default CopyFrom clears Keys before copying and replaces the
        /// collection rather than merging. It is a plain field, not a configuration property, so it
        /// is never read from or written to the file.
        /// </summary>
        private bool _removeAllKeys = true;
        public ApplicationOptionsSection()
            : base()
        {
        }

        /// <summary>
        /// Gets the ApplicationName
        /// </summary>
        /// <returns>The ApplicationName.</returns>
        [ConfigurationProperty("ApplicationName", DefaultValue = "", IsRequired = true)]
        public string ApplicationName
        {
            get
            {
                // Comes from the section's registered name in the configuration file, not from the
                // bag, so the declared attribute default is not what this returns.
                return SectionInformation.Name;
            }
        }

        public bool RemoveAllKeys
        {
            get { return _removeAllKeys; }
            set { _removeAllKeys = value; }
        }

        /// <summary>
        /// Gets the Keys
        /// </summary>
        /// <returns>The Keys.</returns>
        [ConfigurationProperty("Keys", IsDefaultCollection = false)]
        public ApplicationKeys Keys
        {
            get
            {
                _keys = (ApplicationKeys) this["Keys"];
                return _keys;
            }
        }


        /// <summary>
        /// Gets the TemplatePath
        /// </summary>
        /// <returns>The TemplatePath.</returns>
        [ConfigurationProperty("TemplatePath")]
        public ApplicationElement TemplatePath
        {
            get
            {
                return (ApplicationElement)this["TemplatePath"];
            }
        }

        /// <summary>
        /// Gets the SaveToFileOption
        /// </summary>
        /// <returns>The SaveToFileOption.</returns>
        [ConfigurationProperty("SaveToFileOption")]
        public FileSaveElement SaveToFileOption
        {
            get
            {
                return (FileSaveElement)this["SaveToFileOption"];
            }
        }

        /// <summary>
        /// Copy properties and settings from source ApplicationOptions into this
        /// </summary>
        public void CopyFrom(ApplicationOptionsSection source)
        {
            // Only Key, KeyValue and Description are copied, so TemplatePath's ValueType and Scope
            // keep their current values.
            TemplatePath.Key = source.TemplatePath.Key;
            TemplatePath.KeyValue = source.TemplatePath.KeyValue;
            TemplatePath.Description = source.TemplatePath.Description;

            SaveToFileOption.IsSaveToFile = source.SaveToFileOption.IsSaveToFile;

            // When saving is off in source, format, path and prompt are reset rather than copied,
            // but FileSaveFormat keeps its current value.
            if (source.SaveToFileOption.IsSaveToFile)
            {
                SaveToFileOption.FileFormat = source.SaveToFileOption.FileFormat;
                SaveToFileOption.FilePath = source.SaveToFileOption.FilePath;
                SaveToFileOption.IsPromptOnSave = source.SaveToFileOption.IsPromptOnSave;
                SaveToFileOption.FileSaveFormat = source.SaveToFileOption.FileSaveFormat;
            }
            else
            {
                SaveToFileOption.FileFormat = string.Empty;
                SaveToFileOption.FilePath = string.Empty;
                SaveToFileOption.IsPromptOnSave = false;
            }

            // With RemoveAllKeys false, keys present here but missing from source survive, keys in
            // both take source's value and description, and new keys are added. For example, with
            // {A,B} here and {B,C} in source, the result is {A,B,C} with B updated, whereas with
            // true the result is {B,C}.
            if (RemoveAllKeys)
            {
                Keys.Clear();
            }

            foreach (ApplicationElement key in source.Keys)
            {
                if (Keys.Contains(Conversions.ToString(key.Key)))
                {
                    // Looked up through source's indexer by the same key, which yields the entry
                    // the loop is on; only KeyValue and Description are taken from it.
                    ApplicationElement updatedKey = source.Keys[key.Key];

                    Keys[key.Key].KeyValue = updatedKey.KeyValue;
                    Keys[key.Key].Description = updatedKey.Description;
                }
                else
                {
                    // The source's own element instance is what gets passed to Add.
                    Keys.Add(key);
                }
            }
        }

        protected override void DeserializeSection(XmlReader reader)
        {
            base.DeserializeSection(reader);
        }

        protected override string SerializeSection(ConfigurationElement parentElement, string name, ConfigurationSaveMode saveMode)
        {
            return base.SerializeSection(parentElement, name, saveMode);
        }

        /// <summary>
        /// Raises PropertyChanged only when a handler is attached.
        /// </summary>
        private void RaisePropertyChangedEvent(string propertyName)
        {
            if ((PropertyChanged != null))
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;
    }
}
