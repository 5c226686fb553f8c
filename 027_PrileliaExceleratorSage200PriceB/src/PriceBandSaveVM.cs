/*
 * Price band row for the save dialog, built from a name and a description.
 */
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI
{
    public class PriceBandSaveVM : PriceBandBaseVM
    {
        public PriceBandSaveVM(string name, string description)
        {
            this.Name = name;
            this.Description = description;
        }
    }
}
