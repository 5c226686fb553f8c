/*
 * A browse over document layouts. DisplayDocumentLayouts returns a success flag with a message,
 * and SelectedLayout holds the chosen layout.
 */
namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IDocumentLayoutBrowse: IBrowseExcelerator
    {
        (bool success, string msg) DisplayDocumentLayouts();
        string SelectedLayout { get; set; }
    }
}
