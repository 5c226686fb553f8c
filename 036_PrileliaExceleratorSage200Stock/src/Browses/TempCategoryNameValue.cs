using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Stock.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Excelerator.Sage200.Types.Browse;

// ReSharper disable once CheckNamespace - We want this class to be in the Browses Namespace

namespace Prilelia.Excelerator.Sage200.Stock.Browses;

/// <summary>
/// Plain holder pairing a category name with one of its values.
/// </summary>
public class TempCategoryNameValue
{
    public string Name { get; set; }
    public string Value { get; set; }
}
