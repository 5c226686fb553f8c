/*
 * Holds one warning option's display text; the parameterless constructor leaves Text null.
 */
namespace Prilelia.Wpf.ViewModels
{
	public class WarningOptionViewModel
	{

		public string Text { get; set; }

		public WarningOptionViewModel()
		{ }
		public WarningOptionViewModel(string txt)
		{
			this.Text = txt;
		}
	}
}
