using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace Prilelia.Excelerator.Shared.UserControls
{
    /// <summary>
    /// The modules the product found, one line each: caption, assembly and version, whether the
    /// module is loaded yet, and what the product adds about it.
    /// </summary>
    public class LoadInformation : UserControl
    {
        private readonly ModuleDefinitionList _moduleDefinitionList;
        private readonly TextBox _text = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, WordWrap = false };

        public LoadInformation(ModuleDefinitionList moduleDefinitionList)
        {
            _moduleDefinitionList = moduleDefinitionList ?? throw new ArgumentNullException(nameof(moduleDefinitionList));
            Controls.Add(_text);
            Load += (sender, e) => _text.Text = Information();
        }

        public IAssemblyLoader AssemblyLoader { get; set; }

        /// <summary>
        /// More about the module with this name, for a product to add.
        /// </summary>
        protected virtual string ExtraModuleInformation(string moduleName)
        {
            return "";
        }

        public string Information()
        {
            return string.Join(Environment.NewLine, _moduleDefinitionList.Select(moduleDef =>
                string.Join("  ", new[]
                {
                    moduleDef.Caption,
                    moduleDef.AssemblyName,
                    Version(moduleDef.Path),
                    moduleDef.ExObject != null ? "loaded" : "not loaded",
                    ExtraModuleInformation(moduleDef.ModuleName)
                }.Where(x => !string.IsNullOrEmpty(x)))));
        }

        private static string Version(string path)
        {
            if (string.IsNullOrEmpty(path) || !File.Exists(path))
            {
                return "not installed";
            }
            return AssemblyName.GetAssemblyName(path).Version.ToString();
        }
    }
}
