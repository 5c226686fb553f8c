using Prilelia.DTO.Base;

namespace Prilelia.Excelerator.Sage200.Shared
{
    /// <summary>
    /// The Sage 200 add-in's state shared by its parts: the company chosen on the menu
    /// ("MenuSelectedCompany") and the Excel window that owns the dialogs ("OwnerHwnd").
    /// </summary>
    public class S200ProductState : ProductState
    {
    }
}
