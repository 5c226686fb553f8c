/*
 * Wraps one browse field's metadata, or stands in for a named category, as a node in a tree whose
 * Children are nodes of the same type. Category nodes use the category name for Name, FriendlyName
 * and the tooltip, while field nodes read these from FieldMetaData. Visibility and selection raise
 * change notifications, and a property change inside any child is raised again as a change of
 * Children, so a parent bound to its children sees edits made below it.
 */
using System.ComponentModel;
using Prilelia.DTO.Base.MetaData;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Models;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public class ExtendedBrowseFieldMetadata : BaseViewModel
    {
        /// <summary>
        /// Builds a category node; FieldMetaData stays null, so every text property must take the
        /// IsCategory branch for this node.
        /// </summary>
        public ExtendedBrowseFieldMetadata(string categoryName)
        {
            IsCategory = true;
            Category = categoryName;
            FieldMetaData = null;
            IsVisible = true;
        }

        public BrowseMetadata FieldMetaData { get; set; }

        private bool _isVisible;

        public bool IsVisible
        {
            get => _isVisible;
            set => SetPropertyValue(value, ref _isVisible);
        }

        public bool IsEnable { get; set; }

        /// <summary>
        /// Builds a field node; IsCategory keeps its default of false. A mandatory field starts
        /// visible and cannot be toggled (IsEnable false), while an optional field starts hidden
        /// and can be switched on.
        /// </summary>
        public ExtendedBrowseFieldMetadata(BrowseMetadata fieldMetaData)
        {
            FieldMetaData = fieldMetaData;
            IsVisible = fieldMetaData.IsMandatory;
            IsEnable = !fieldMetaData.IsMandatory;
        }

        public string Name => IsCategory ? Category : FieldMetaData.Name;


        /// <summary>
        /// A blank or whitespace friendly name falls back to Name, e.g. FriendlyName "  " with Name
        /// "Code" gives "Code".
        /// </summary>
        public string FriendlyName => IsCategory
            ? Category
            : string.IsNullOrWhiteSpace(FieldMetaData.FriendlyName)
                ? Name
                : FieldMetaData.FriendlyName;

        public string ToolTipText =>
            IsCategory ? Category : $"Field name:{Name} Mandatory?{IsVisible}";

        private ObservableItemsCollection<ExtendedBrowseFieldMetadata> _children;

        public ObservableItemsCollection<ExtendedBrowseFieldMetadata> Children
        {
            get
            {
                // The collection is made on first read, and its item-change handler is attached
                // only then, so every child added through this property is watched.
                if (_children == null)
                {
                    _children = new ObservableItemsCollection<ExtendedBrowseFieldMetadata>();

                    _children.ItemPropertyChangedEvent += (sender, e) =>
                    {
                        RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("Children"));
                    };
                }
                return _children;
            }
        }

        public bool IsCategory { get; set; }

        public string Category { get; set; }

        private bool _isSelected;

        public bool IsItemSelected
        {
            get => _isSelected;
            set => SetPropertyValue(value, ref _isSelected);
        }
    }
}
