/*
 * Keeps the user's module order as a list of caption and order pairs. GetModulesOrder reads the
 * user's copy, or else the installed one, sorted by Order. MergeList fits that list to the modules
 * found and writes it back only when it changed. Save writes only the user's copy.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Prilelia.API.Common;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// The user's module order, kept in the file FileName (.xml) in the user's Excelerator folder.
    /// Until the user has one, the list of that name installed beside the add-in gives the order.
    /// </summary>
    public class ModuleOrderListProvider : IModuleOrderProvider
    {
        public ModuleOrderListProvider(string fileName)
        {
            FileName = fileName ?? throw new ArgumentNullException(nameof(fileName));
        }

        public string FileName { get; }

        private string UserListPath => Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Prilelia", "Excelerator", FileName + ".xml");

        private string InstalledListPath => Path.Combine(Path.GetDirectoryName(new System.Uri(typeof(ModuleOrderListProvider).Assembly.CodeBase).LocalPath), FileName + ".xml");

        public IList<ModuleOrderDTO> GetModulesOrder()
        {
            // Once the user's file exists it wins. With neither file the order is empty, so
            // MergeList numbers every module from 1.
            var path = File.Exists(UserListPath) ? UserListPath : InstalledListPath;
            if (!File.Exists(path))
            {
                return new List<ModuleOrderDTO>();
            }
            return ObjectXMLWCFSerializer<List<ModuleOrderDTO>>.Load(path).OrderBy(x => x.Order).ToList();
        }

        public void MergeList(ModuleDefinitionList moduleDefinitionList)
        {
            var captions = moduleDefinitionList.Select(x => x.Caption).ToList();
            var order = GetModulesOrder().ToList();
            // Entries whose caption is no longer found are dropped and keep their saved Order. New
            // captions follow at one past the highest Order: kept orders 1 and 3 give a new module
            // 4.
            var merged = order.Where(x => captions.Contains(x.Description)).ToList();
            foreach (var caption in captions.Where(c => !merged.Any(x => x.Description == c)))
            {
                merged.Add(new ModuleOrderDTO { Description = caption, Order = merged.Count == 0 ? 1 : merged.Max(x => x.Order) + 1 });
            }
            // The list is saved when the count or any caption at the same position differs. An
            // unchanged installed list therefore creates no user file.
            if (merged.Count != order.Count || merged.Where((x, i) => x.Description != order[i].Description).Any())
            {
                Save(merged);
            }
        }

        public void Save(List<ModuleOrderDTO> moduleOrders)
        {
            // The folder may not exist before the first save, and CreateDirectory does nothing
            // when it already exists.
            Directory.CreateDirectory(Path.GetDirectoryName(UserListPath));
            ObjectXMLWCFSerializer<List<ModuleOrderDTO>>.Save(moduleOrders, UserListPath);
        }
    }
}
