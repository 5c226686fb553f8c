/*
 * Appends field names to a dictionary, numbering them from 1 in the order they are added.
 */
using System.Collections.Generic;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public static class BrowseExtensions
    {
        public static Dictionary<string, int> AddField(this Dictionary<string, int> fieldList, string fieldName) 
        {
            // A duplicate name throws, so each field appears only once.
            fieldList.Add(fieldName, fieldList.Count + 1);
            return fieldList;
        }
    }
}
