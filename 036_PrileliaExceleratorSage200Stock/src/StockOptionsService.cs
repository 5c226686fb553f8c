/*
 * Adds five stock settings to the options inherited from the master options base, and names the
 * application that these options belong to. Every default value is stored as a string: "5" for the
 * two array sizes, and the Boolean true or false string for the flags.
 */
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Types.Configuration;
using System;

namespace Prilelia.Excelerator.Sage200.Stock
{
    public class StockOptionsService
        : MasterOptionsServiceBase
    {
        protected override OptionDefinitionList OptionDefinitions()
        {
            // Starts from the base definitions so the shared options stay in place, then appends
            // the stock ones after them.
            OptionDefinitionList optionDefinitions = base.OptionDefinitions();
            // Unlike the four options below, this one sets no Scope, so it keeps the definition's
            // default scope.
            optionDefinitions.Add(new OptionDefinitionDTO() { Description = "Download ignores inactive products?", Key = "IgnoreInactiveProducts", ValueType = OptionValueType.Boolean, DefaultValue = Boolean.FalseString });
            optionDefinitions.Add(new OptionDefinitionDTO() { Description = "Sales and purchase units array size", Key = "UnitsArraySize", ValueType = OptionValueType.Integer, Scope = OptionScopeEnum.Session, DefaultValue = (5).ToString() });
            optionDefinitions.Add(new OptionDefinitionDTO() { Description = "Delete units that are not on sheet?", Key = "DeleteUnitsNotOnSheet", ValueType = OptionValueType.Boolean, Scope = OptionScopeEnum.Session, DefaultValue = Boolean.FalseString }); ;
            optionDefinitions.Add(new OptionDefinitionDTO() { Description = "Ignore missing locations?", Key = "IgnoreMissingLocations", ValueType = OptionValueType.Boolean, Scope = OptionScopeEnum.Session, DefaultValue = Boolean.TrueString }); ;
            // The "SearchCategories" key holds a number, the array size, not a list of categories.
            optionDefinitions.Add(new OptionDefinitionDTO() { Description = "Search categories array size", Key = "SearchCategories", ValueType = OptionValueType.Integer, Scope = OptionScopeEnum.Session, DefaultValue =  (5).ToString() }); ;
            return optionDefinitions;
        }

        protected override string ApplicationName
        {
            // Used as the application name for these option definitions.
            get { return "Sage200StockExcelerator"; }
        }
    }
}
