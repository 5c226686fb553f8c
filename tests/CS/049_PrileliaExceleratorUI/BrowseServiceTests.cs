/*
 * Exercises the browse base class through a small subclass whose columns are read from the
 * attributed properties of a row class and whose rows are an in-memory list. Each test builds a
 * fresh browse whose settings service is pointed at a folder unique to the test instance, and
 * Dispose removes that folder. The tests check three things. Available fields are listed and
 * flagged mandatory. GetData orders its metadata by the requested columns and rejects unknown
 * ones. A saved column choice that drops a mandatory column is replaced by the defaults.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Autofac.Events;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Configuration;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;
using Xunit;

namespace Prilelia.Tests.ExceleratorUI
{
    // A module's browse: its columns come from the fields of its row class, its settings are
    // kept in a JSON file, its rows come from the server.
    public class CustomerForBrowse
    {
        /// <summary>
        /// GetAvailableFields is expected to list these properties in declaration order: Code,
        /// Name, Balance.
        /// </summary>
        [DTOField("Account code", 8)]
        public string Code { get; set; }

        [DTOField("Name", 60)]
        public string Name { get; set; }

        [DTOField("Balance", 0)]
        public decimal Balance { get; set; }
    }

    public class CustomerBrowse : BrowseServiceBase<BrowseSettings>
    {
        /// <summary>
        /// GetSourceData returns this list whatever its arguments, so a test seeds rows here and
        /// GetData hands back this same instance.
        /// </summary>
        public List<object> Rows = new List<object>();
        /// <summary>
        /// Public and mutable so a test can add a name the row class lacks; MandatoryFields reads
        /// it on every call, so changes made before GetAvailableFields take effect.
        /// </summary>
        public List<string> Mandatory = new List<string> { "Code" };

        public CustomerBrowse(INewBrowseParams newBrowseParams) : base(newBrowseParams)
        {
            // The fallback test expects this routine to give every field in declaration order,
            // numbered from 1.
            SetDefaultFieldsFunc = SetDefaultFields;
        }

        protected override List<string> MandatoryFields => Mandatory;

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs) =>
            Task.FromResult(SharedGetAvailableFieldsDTO<CustomerForBrowse>());

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData => _ => Task.FromResult(Rows);
    }

    public class BrowseServiceTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets its own folder under the
        /// temp path.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "BrowseServiceTests" + Guid.NewGuid().ToString("N"));

        private class FolderSettings : BrowseSettingsService
        {
            public string Folder;
            protected override string SettingsFolder => Folder;
        }

        /// <summary>
        /// Browse() sets only BrowseSettingsService; the event publisher, product state and cache
        /// manager stay null in every test.
        /// </summary>
        private class BrowseParams : INewBrowseParams
        {
            public IBrowseSettingsService BrowseSettingsService { get; set; }
            public IEventPublisher EventPublisher { get; set; }
            public IProductState ProductState { get; set; }
            public ICacheManager CacheManager { get; set; }
        }

        private CustomerBrowse Browse() =>
            new CustomerBrowse(new BrowseParams { BrowseSettingsService = new FolderSettings { Folder = _folder } });

        [Fact]
        public async Task BrowseDataComesWithTheColumnsAskedForAndMandatoryColumnsLead()
        {
            var browse = Browse();
            // One row whose values follow the columns requested below, Balance then Code; the
            // browse passes rows through untouched.
            browse.Rows.Add(new List<object> { 12.5m, "C1" });

            var fields = (await browse.GetAvailableFields(new BrowseServiceArgs())).ToList();
            Assert.Equal(new[] { "Code", "Name", "Balance" }, fields.Select(f => f.Name));
            Assert.Equal(new[] { true, false, false }, fields.Select(f => f.IsMandatory));

            var result = await browse.GetData(new BrowseGetDataArgs(new List<string> { "Balance", "Code" }));
            Assert.Equal(new[] { "Balance", "Code" }, result.FieldMetaData.Select(f => f.Name));
            Assert.Same(browse.Rows, result.BrowseData);
            Assert.Equal("System.Decimal", result.FieldMetaData[0].DataType);

            // Town is neither a property of the row class nor mandatory, so GetData throws a plain
            // Exception naming the field.
            var unknown = await Assert.ThrowsAsync<Exception>(() => browse.GetData(new BrowseGetDataArgs(new List<string> { "Town" })));
            Assert.Equal("Field Town in list of visible fields but is not on list of available fields", unknown.Message);
        }

        [Fact]
        public async Task SavedColumnsWithoutAMandatoryOneFallBackToTheDefaults()
        {
            var browse = Browse();
            // Nothing has been saved in this test's fresh folder yet.
            Assert.Null(await browse.GetSettings(new BrowseServiceArgs()));

            var chosen = new Dictionary<string, int> { { "Balance", 1 }, { "Code", 2 } };
            // Code is included, so the saved choice comes back unchanged.
            browse.SaveSettings(new BrowseSaveSettingsArgs(new BrowseSettings(chosen, true, false)));
            Assert.Equal(chosen, (await browse.GetSettings(new BrowseServiceArgs())).VisibleFields);

            // This choice omits the mandatory Code, so reading back yields the defaults Code 1,
            // Name 2, Balance 3 instead of Name alone, with ShowColumnsFilters still true.
            browse.SaveSettings(new BrowseSaveSettingsArgs(new BrowseSettings(new Dictionary<string, int> { { "Name", 1 } }, true, false)));
            var settings = await browse.GetSettings(new BrowseServiceArgs());
            Assert.Equal(new Dictionary<string, int> { { "Code", 1 }, { "Name", 2 }, { "Balance", 3 } }, settings.VisibleFields);
            Assert.True(settings.ShowColumnsFilters);
        }

        [Fact]
        public async Task AMandatoryColumnTheDTODoesNotHaveStopsTheBrowse()
        {
            var browse = Browse();
            // A mandatory name with no matching property makes GetAvailableFields throw
            // ArgumentNullException instead of listing columns.
            browse.Mandatory.Add("Town");

            await Assert.ThrowsAsync<ArgumentNullException>(() => browse.GetAvailableFields(new BrowseServiceArgs()));
        }

        public void Dispose()
        {
            // Recursive, so any settings files a test saved are removed with the folder.
            if (Directory.Exists(_folder)) Directory.Delete(_folder, true);
        }
    }
}
