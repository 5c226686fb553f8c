/*
 * Holds the display settings of one menu entry: its title, tooltip, an optional image or check
 * box, a header flag, and an OnSelected callback that receives the entry itself. Only IsActive
 * raises a change notification, so changes to the other properties after binding are not
 * announced.
 */
using System;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public class MenuOptionVM : BaseViewModel
    {
        public bool ShowImage { get; set; }
        public string ImagePath { get; set; }
        public bool ShowCheckBox { get; set; }

        private bool _isActive;

        public bool IsActive
        {
            get => _isActive;
            set
            {
                _isActive = value;
                OnPropertyChanged("IsActive");
            }
        }
        public string Title { get; set; }
        public bool IsHeader { get; set; }
        
        public Action<MenuOptionVM> OnSelected { get; set; }
        public string TooltipText { get; set; }
    }
}
