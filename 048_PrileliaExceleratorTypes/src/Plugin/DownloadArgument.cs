/*
 * Carries download parameters, a cancel flag and the resulting items between callers.
 */
using System.Collections;

namespace Prilelia.Excelerator.Types.Plugin
{
    public class DownloadArgument
    {
        public IEnumerable Parameters { get; set; }

        public bool Cancel { get; set; }

        public IEnumerable Result { get; set; }
    }
}
