using System.Collections.ObjectModel;
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.UI.ViewModels
{
    /// <summary>
    /// One node of the range designer's tree: a range of the module's metadata, or a group heading
    /// holding ranges. Ticking IsOnSheet asks the designer to add the range to the sheet, and
    /// clearing it to delete it.
    /// </summary>
    public class RangeVM : BaseViewModel, IChildRanges
    {
        private string _name;
        private string _description;
        private bool _isRangeGroupHeading;
        private bool _isOnSheet;
        private string _refersTo;
        private int _sizeOnSheet;

        public ObservableCollection<RangeVM> ChildRanges { get; } = new ObservableCollection<RangeVM>();

        public IChildRanges Parent { get; set; }

        public string Name
        {
            get => _name;
            set => SetPropertyValue(value, ref _name);
        }

        public string Description
        {
            get => _description;
            set => SetPropertyValue(value, ref _description);
        }

        public bool IsRangeGroupHeading
        {
            get => _isRangeGroupHeading;
            set => SetPropertyValue(value, ref _isRangeGroupHeading);
        }

        public bool IsOnSheet
        {
            get => _isOnSheet;
            set => SetPropertyValue(value, ref _isOnSheet);
        }

        public string RefersTo
        {
            get => _refersTo;
            set => SetPropertyValue(value, ref _refersTo);
        }

        public int SizeOnSheet
        {
            get => _sizeOnSheet;
            set => SetPropertyValue(value, ref _sizeOnSheet);
        }

        /// <summary>
        /// The range name of the field, which keys it in the sheet's metadata.
        /// </summary>
        public string FullPropertyName { get; set; }
        public bool IsDownloadOnly { get; set; }
        public bool IsMirrorDownloadOnly { get; set; }
        public bool IsSublist { get; set; }
        public string DataType { get; set; }
        public int DataLength { get; set; }
        public EnumHeadDetailInd HeaderDetailIndicator { get; set; } = EnumHeadDetailInd.DetailOnly;
        public bool CanBeHeader { get; set; }
        public bool Mandatory { get; set; }
        public bool IsKeyRange { get; set; }
        public string BasicToolTip { get; set; }
    }
}
