/*
 * Stores settings objects as JSON files in SettingsFolder, one file per id, and keeps an in-memory
 * cache per instance. Reads check the cache first, then deserialize the file with Json.NET and
 * cache any non-null result. Saves update the cache, create the folder if needed and overwrite the
 * file. The synchronous and asynchronous variants take the same steps and share the cache, and the
 * id is used as the file name as given, with no extension added.
 */
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;

namespace Prilelia.Excelerator.Configuration
{
    public abstract class JsonFileSettingsService : ISettingsService
    {
        /// <summary>
        /// The cache holds the objects themselves, so changes a caller makes to a returned or saved
        /// object show up in later reads without touching the file.
        /// </summary>
        private Dictionary<string, object> _cache = new Dictionary<string, object>();

        protected abstract string SettingsFolder { get; }

        public virtual TSettings GetSettings<TSettings>(string id, TaskServiceArgs serviceArgs)
        {
            // A cache hit is cast to TSettings, so reading an id as a different type from the one
            // cached throws InvalidCastException.
            if (_cache.ContainsKey(id))
                return (TSettings)_cache[id];

            // The folder is created even on reads, so a read for a missing id still leaves an
            // empty folder behind.
            if (!Directory.Exists(this.SettingsFolder))
                Directory.CreateDirectory(this.SettingsFolder);

            if (File.Exists(this.FullFilePath(id)))
            {
                // Read errors happen outside the try and propagate; only deserialization and cast
                // failures below are swallowed.
                var json = this.ReadText(this.FullFilePath(id));

                try
                {
                    var settings = (TSettings)JsonConvert.DeserializeObject(json, typeof(TSettings));

                    // Only non-null results are cached, so a null JSON value or unreadable content
                    // returns default and the file is read again next time.
                    if (settings != null) this.AddToCache(id, settings);

                    return settings;
                }
                catch (Exception)
                { }

                return default(TSettings);
            }
            else
                return default(TSettings);
        }

        public virtual async Task<TSettings> GetSettingsAsync<TSettings>(string id, TaskServiceArgs serviceArgs)
        {
            if (_cache.ContainsKey(id))
                return (TSettings)_cache[id];

            if (!Directory.Exists(this.SettingsFolder))
                Directory.CreateDirectory(this.SettingsFolder);

            if (File.Exists(this.FullFilePath(id)))
            {
                // Takes the same steps as GetSettings, with the file read asynchronously.
                var json = await ReadTextAsync(this.FullFilePath(id));

                try
                {
                    var settings = (TSettings)JsonConvert.DeserializeObject(json, typeof(TSettings));

                    if (settings != null) this.AddToCache(id, settings);

                    return settings;
                }
                catch (Exception)
                { }

                return default(TSettings);
            }
            else
                return default(TSettings);
        }

        private void AddToCache(string id, object settings)
        {
            // Inserts or replaces, so saving an id twice keeps the latest object.
            if (!_cache.ContainsKey(id))
                _cache.Add(id, settings);
            else
                _cache[id] = settings;
        }

        public virtual async Task SaveSettingsAsync<TSettings>(string id, TSettings settings, TaskServiceArgs serviceArgs)
        {
            var json = JsonConvert.SerializeObject(settings);

            // The cache is updated before the file is written, so a later read returns this object
            // even if the write below throws.
            this.AddToCache(id, settings);

            if (!Directory.Exists(this.SettingsFolder))
                Directory.CreateDirectory(this.SettingsFolder);

            await this.WriteTextAsync(this.FullFilePath(id), json);
        }

        public virtual void SaveSettings<TSettings>(string id, TSettings settings, TaskServiceArgs serviceArgs)
        {
            var json = JsonConvert.SerializeObject(settings);

            this.AddToCache(id, settings);

            if (!Directory.Exists(this.SettingsFolder))
                Directory.CreateDirectory(this.SettingsFolder);

            this.WriteText(this.FullFilePath(id), json);
        }

        private async Task WriteTextAsync(string filePath, string text)
        {
            // A StreamWriter opened by path overwrites any existing file instead of appending.
            using (StreamWriter sourceWriter = new StreamWriter(filePath))
            {
                await sourceWriter.WriteAsync(text);
            }
        }

        private void WriteText(string filePath, string text)
        {
            using (StreamWriter sourceWriter = new StreamWriter(filePath))
            {
                sourceWriter.Write(text);
            }
        }

        private async Task<string> ReadTextAsync(string filePath)
        {
            using (StreamReader sourceReader = new StreamReader(filePath))
            {
                return await sourceReader.ReadToEndAsync();
            }
        }

        private string ReadText(string filePath)
        {
            string retVal;
            using (StreamReader sourceReader = new StreamReader(filePath))
            {
                retVal = sourceReader.ReadToEnd();
            }

            return retVal;
        }

        protected string FullFilePath(string settingsFileName)
        {
            // For example, folder F and id "grid" give F\grid.
            return Path.Combine(this.SettingsFolder, settingsFileName);
        }
    }
}
