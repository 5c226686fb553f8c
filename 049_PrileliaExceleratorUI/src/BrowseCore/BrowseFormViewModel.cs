/*
 * View model for the browse dialog: it keeps the OK action given by the form and holds the
 * selection and sizing values the view binds to. IsMultiSelectionAllowed, TopSelectMaxHeight and
 * SelectMaxWidth are set through SetPropertyValue, while the other members are plain
 * auto-properties.
 */
using System.Collections;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.UI;
using Prilelia.Excelerator.UI.UserControls;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.ViewModels;
using Action = System.Action;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public class BrowseFormViewModel : ValidationWithAsyncViewModel
    {
        private bool _IsMultiSelectionAllowed;
        public int SelectedIndex { get; set; } = -1;

        /// <summary>
        /// The default top selection height is 400 until a caller sets TopSelectMaxHeight.
        /// </summary>
        private double _topSelectMaxHeight = 400;

        /// <summary>
        /// BrowseForm passes its ActionOnOk here, so confirming OK runs the form's selection logic.
        /// </summary>
        public BrowseFormViewModel(System.Action<ValidationViewModel> okAction)
        {
            this.ActionOnOk = okAction;
        }

        public IEnumerable<ExtendedBrowseFieldMetadata> FieldsToShow { get; set; }

        public bool IsMultiSelectionAllowed
        {
            get => _IsMultiSelectionAllowed;
            set => this.SetPropertyValue(value, ref _IsMultiSelectionAllowed);
        }

        public IList Items { get; set; }
        public IList SelectedData { get; private set; }

        public double TopSelectMaxHeight
        {
            get { return _topSelectMaxHeight; }
            set { SetPropertyValue(value, ref _topSelectMaxHeight); }
        }

        private double _selectMaxWidth;
        public double SelectMaxWidth
        {
            get { return _selectMaxWidth; }
            set { SetPropertyValue(value, ref _selectMaxWidth); }
        }
    }
}
