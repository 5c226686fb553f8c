/*
 * Option definitions looked up by each item's Key through KeyedCollection. Adding a second item
 * with the same Key throws ArgumentException.
 */
using System.Collections.ObjectModel;

namespace Prilelia.Excelerator.Types.Configuration
{
    public class OptionDefinitionList : KeyedCollection<string, OptionDefinitionDTO>
    {
        public OptionDefinitionList()
        {
        }

        public string ApplicationName { get; set; }

        protected override string GetKeyForItem(OptionDefinitionDTO item)
        {
            return item.Key;
        }

        private bool UseServerTemplate { get; set; }
    }
}
