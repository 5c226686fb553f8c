/*
 * Defines a void callback type that takes one string, for menu commands.
 */
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using log4net;
using Newtonsoft.Json.Linq;

namespace Prilelia.Excelerator.Core
{
    public delegate void MenuCommandDelegate(string enteredValue);
}
