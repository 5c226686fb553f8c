/*
 * Abstract base for browses over items that carry a code and a name. Subclasses supply the form
 * caption and may override the column visibility flags, the captions and whether the name or the
 * code is written out. The field list comes from CodeAndNameDTO metadata and is relabelled and
 * filtered by those flags. When a result is picked, its code or name is put into the current
 * spreadsheet range at the given line.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Wpf.ViewModels;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Prilelia.Excelerator.Sage200.Browses
{
    /// <summary>
    /// Use this when developing a Browse for items that return Code and Name as interface
    /// </summary>
    public abstract class NewCodeAndNameItemsBrowse : Prilelia.Excelerator.UI.BrowseCore.BrowseExceleratorBase
    {
        protected abstract string FormCaption { get; }

        /// <summary>
        /// These defaults have private setters, so a subclass changes them only by overriding the
        /// getter, for example to hide a column or rename it.
        /// </summary>
        protected virtual bool ShowCode { get; private set; } = true;
        protected virtual string CodeCaption { get; private set; } = "Code";
        protected virtual bool ShowDescription { get; private set; } = true;
        protected virtual string DescriptionCaption { get; private set; } = "Description";

        /// <summary>
        /// This defaults to false, so CopyResult writes the code unless a subclass overrides it.
        /// </summary>
        protected virtual bool PopulateFromName { get; }

        public NewCodeAndNameItemsBrowse(IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(browseExceleratorBaseParams, settingsFileName)
        {
            this.HelpPage = @"https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/browse-download-sage-data";
        }


        /// <summary>
        /// Get all the avaliable fields that can be returned from this Browse
        /// </summary>
        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            return Task.Run(() =>
            {
                var items = base.InternalGetAvailableFieldsDTO<CodeAndNameDTO>();

                if (this.ShowCode)
                {
                    // First throws if the metadata has no field with this name, so the DTO fields
                    // must include both Code and Name.
                    items.First(x => x.Name == "Code").FriendlyName = this.CodeCaption;
                }

                if (this.ShowDescription)
                {
                    items.First(x => x.Name == "Name").FriendlyName = this.DescriptionCaption;
                }

                // Hiding is applied after relabelling and filters by field Name. For example, with
                // ShowCode false, every field except Code is returned.
                if (!this.ShowCode)
                {
                    return items.Where(x => x.Name != "Code").ToList();
                }

                if (!this.ShowDescription)
                {
                    return items.Where(x => x.Name != "Name").ToList();
                }

                return items;

            }); 
        }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();
            ViewModel.Caption = FormCaption;
            ViewModel.FormWidth = 50;
        }

        /// <summary>
        /// Returns the code for the browse item
        /// </summary>
        protected override string PrimaryColumnValue(object dto)
        {
            // This is an unchecked cast, so dto must be a CodeAndNameDTO.
            return ((CodeAndNameDTO)dto).Code;
        }

        /// <summary>
        /// Copy the Result into to the Spreadsheet
        /// </summary>
        protected override void CopyResult(int lineIndex, object resultSet)
        {
            var rangeName = this.CurrentRange.RangeName;

            if (this.PopulateFromName)
            {
                SpreadsheetIOAPI.PutValue(lineIndex, rangeName, ((CodeAndNameDTO)resultSet).Name);
            }
            else
            {
                SpreadsheetIOAPI.PutValue(lineIndex, rangeName, ((CodeAndNameDTO)resultSet).Code);
            }

            // This writes back the range name read before PutValue, so the range ends with the
            // name it had on entry.
            this.CurrentRange.RangeName = rangeName;

        }
    }
}
