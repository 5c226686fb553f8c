using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base.Types;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces.Repositories;
using Prilelia.Excelerator.UI.Menus;
using Prilelia.Excelerator.UI.Menus.Classes;
using log4net;
using Newtonsoft.Json.Linq;

namespace Prilelia.Excelerator.Core
{
    /// <summary>
    /// Menu commands get the user's input as a single string, with no return value.
    /// </summary>
    public delegate void MenuCommandDelegate(string enteredValue);
}
