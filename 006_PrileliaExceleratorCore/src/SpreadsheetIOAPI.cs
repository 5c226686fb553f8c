/*
 * Maps named spreadsheet ranges to DTO object graphs in both directions, using the Excel metadata
 * and range-status data held by the range group status cache. When reading, LoadSheet steps
 * through rows 1 to the largest range size. The key range or ranges chosen by SetKeyRangeValue
 * decide which rows hold data. For each transaction group level it builds a DTO through
 * GetValuesForDTO, GetComplexType, GetPropertyIntoDTO and the GetValue family, then attaches it to
 * the DTO one level up. When writing, PutDTOToSheet and PutDTOListToSheet recurse through
 * PutValuesForComplexType into the typed PutValue overloads, which may redirect to a download
 * range. The read and write paths share _lastValues for carry-forward, control-range and header
 * checks, and _excelMetaDataByType for per-path metadata, and InitializeBeforeLoad must run before
 * rows are read.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using Autofac.Events;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Exceptions;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Metadata;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Ranges;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using PropertyType = Prilelia.API.Types.MetaData.PropertyType;

namespace Prilelia.Excelerator.Core;

/// <summary>
/// Instance fields keep key-range, carry-forward and metadata-cache state between calls within one
/// load or write, so callers reset that state through LoadSheet, InitializeBeforeLoad or the bulk
/// writers rather than mixing operations halfway through.
/// </summary>
public class SpreadsheetIOAPI : Types.Interfaces.ISpreadsheetIOAPI
{
    /// <summary>
    /// The parameters match two of the constructor's by type and name, so a container delegate
    /// factory can supply these two and resolve the configuration provider and event publisher
    /// itself.
    /// </summary>
    public delegate Types.Interfaces.ISpreadsheetIOAPI Factory(Types.Interfaces.ISpreadsheetIO spreadsheetIo, Types.Interfaces.IReadonlyRangeGroupStatusCache rangeGroupStatusCache);

    public readonly Types.Interfaces.ISpreadsheetIO SpreadsheetIO;
    public readonly Types.Interfaces.IReadonlyRangeGroupStatusCache RangeGroupStatusCache;
    /// <summary>
    /// Built once in the constructor but given a lambda, so every full range name it produces uses
    /// the sheet name current at the time of the call.
    /// </summary>
    public readonly Types.Interfaces.IRangeNames RangeNames;

    /// <summary>
    /// Reflection cache keyed by Type; it is never cleared, so it lives as long as this instance.
    /// </summary>
    private readonly PropertyCache _baseClassCache = new();
    private readonly IEventPublisher _eventPublisher;
    /// <summary>
    /// Keyed by a property's full name. While loading it holds the raw string last read for that
    /// field; while writing header ranges it holds the first value written. Access it through
    /// LastValues, which recreates it when null.
    /// </summary>
    private Dictionary<string, object> _lastValues = new();
    /// <summary>
    /// Counts rows that passed ProcessLine in the last LoadSheet; reset at the start of each load.
    /// </summary>
    private int _recordsFound;

    /// <summary>
    /// Keyed by a type path such as a root type name or "Parent.Child"; each entry is the metadata
    /// whose KeyRoot equals that path. GetComplexType and PutValuesForComplexType both fill it with
    /// different filters, so each load or bulk write clears it first.
    /// </summary>
    private Dictionary<string, IEnumerable<ExcelMetaDataField>> _excelMetaDataByType = new();
    /// <summary>
    /// Metadata of the primary key range, set by SetKeyRangeValue; ProcessLine reads it whenever
    /// _keyStatus is not null.
    /// </summary>
    private ExcelMetaDataField _keyRangeMeta;

    /// <summary>
    /// True when extra key ranges take part, letting ProcessLine fall back to them when the primary
    /// key range is empty or is a header.
    /// </summary>
    private bool _isMultipleKeyRanges;
    private RangeStatus _keyStatus;
    private RangeStatusList _multiKeyStatus = new();
    private ExcelMetaDataDTO _multiRangeList = new();
    /// <summary>
    /// When false, a mandatory field read as null throws ExceleratorMandatoryDataMissing; when true
    /// that check is skipped.
    /// </summary>
    public bool BlankCarriesForward { get; set; } = true;

    public SpreadsheetIOAPI(Types.Interfaces.ISpreadsheetIO spreadsheetIo,
        Types.Interfaces.IReadonlyRangeGroupStatusCache rangeGroupStatusCache,
        Types.Configuration.ISpreadsheetIOConfigurationProvider spreadsheetIOConfigurationProvider,
        IEventPublisher eventPublisher)
    {
        SpreadsheetIO = spreadsheetIo ?? throw new ArgumentNullException(nameof(spreadsheetIo));
        RangeGroupStatusCache =
            rangeGroupStatusCache ?? throw new ArgumentNullException(nameof(rangeGroupStatusCache));
        // The publisher may be null; OnStartBulkPopulating and OnEndBulkPopulating then publish
        // nothing.
        _eventPublisher = eventPublisher;
        SpreadsheetIOConfigurationProvider = spreadsheetIOConfigurationProvider ??
                                             throw new ArgumentNullException(
                                                 nameof(spreadsheetIOConfigurationProvider));

        RangeNames = new ExcelRangeNames(() => SpreadsheetIO.SheetName);
    }

    public Types.Configuration.ISpreadsheetIOConfigurationProvider SpreadsheetIOConfigurationProvider { get; set; }

    /// <summary>
    /// Left null by the constructor and loaded by InitializeBeforeLoad; ProcessStringValue reads
    /// ValidateLengthOnLoad from it whenever a string is longer than its metadata Length.
    /// </summary>
    public Types.Interfaces.ISpreadsheetIOConfiguration SpreadsheetIOConfiguration { get; set; }

    /// <summary>
    /// Raised by LoadSheet with "Reading row: N" on processed rows whose index is a multiple of
    /// 100.
    /// </summary>
    public event Types.Interfaces.ISpreadsheetIOAPI.ProcessingRowEventHandler ProcessingRow;

    /// <summary>
    /// Fetches the status from the cache on each call; no copy is kept in this class, so every read
    /// sees the cache's current data.
    /// </summary>
    private RangeGroupStatusDTO RangeGroupStatus()
    {
        return RangeGroupStatusCache.GetData();
    }

    private Dictionary<string, object> LastValues => _lastValues ?? (_lastValues = new Dictionary<string, object>());

    /// <summary>
    /// Raised by the double and decimal writers before writing; the handler gets the value by ref
    /// and may replace it.
    /// </summary>
    public event Types.Interfaces.ISpreadsheetIOAPI.BeforePutDoubleEventHandler BeforePutDouble;

    /// <summary>
    /// Checked only by SetStringToDouble and SetStringToDecimal, so values read through
    /// GetValueByType are rounded but never rejected for extra decimal places.
    /// </summary>
    public bool ValidateDecimalPlaces { get; set; }

    public bool PutValueInDownloadRange { get; set; }

    public bool StripSpacesOnDownload { get; set; }

    /// <summary>
    /// When set, a key range of Double type holding zero (within IsZero's tolerance) counts as an
    /// empty row in ProcessLine.
    /// </summary>
    public bool IgnoreZeroValues { get; set; }

    public ExcelMetaDataDTO ExcelMetadata()
    {
        return RangeGroupStatusCache.GetData().ExcelMetaData;
    }

    /// <summary>
    /// Fills objDTO from one row idx for the type path parentType: simple fields first, then array
    /// members, then nested complex properties, each recursing with an extended path. The first
    /// element returned is true when any simple field, array or nested type produced a value on
    /// this row. The second is true when a control-range field signalled a new list.
    /// checkControlChanged is handed on to GetPropertyIntoDTO and GetArray unchanged.
    /// </summary>
    protected virtual (bool isEmpty, bool isNewList) GetComplexType(int idx, object objDTO,
        bool checkControlChanged, string parentType)
    {
        var newListOnThisLine = false;
        var typeName = parentType;

        // Starts true and becomes false as soon as any value is found; the method returns its
        // negation.
        var listOnThisLine = true;
        // Cached per type path. The cache holds fields whose range is on the sheet, plus mandatory
        // fields so that a missing one is reported; other absent ranges are never read.
        if (!_excelMetaDataByType.ContainsKey(typeName))
            _excelMetaDataByType.Add(typeName,
                ExcelMetadata().Where(excelMetaDataField1 =>
                    (excelMetaDataField1.KeyRoot ?? "") == (typeName ?? "") &&
                    (excelMetaDataField1.IsMandatory ||
                     RangeGroupStatus().StatusList.Contains(excelMetaDataField1.PropertyName.FullName()))));

        // Mandatory fields absent from the sheet sit in this list only so that the next check can
        // report them.
        var metaData = _excelMetaDataByType[typeName];

        foreach (var thisMeta in metaData)
        {
            if (thisMeta.IsMandatory)
                if (!RangeGroupStatus().PropertyExists(thisMeta.PropertyName))
                    throw new ExceleratorMandatoryRangeMissing(thisMeta);

            if (thisMeta.IsSublist)
                GetSubList(thisMeta, objDTO, thisMeta.Name);
            else if (string.IsNullOrWhiteSpace(thisMeta.ArrayBaseProperty) && !thisMeta.IsCompanyProperty &&
                     !thisMeta.IsReadonly && !thisMeta.IsMirroredDownloadOnlyRange)
            {
                var isEmptyNewList1 = GetPropertyIntoDTO(thisMeta, idx,
                    objDTO, checkControlChanged, thisMeta.Name);

                if (isEmptyNewList1.isNewList)
                    newListOnThisLine = true;
                if (!isEmptyNewList1.isEmpty)
                    listOnThisLine = false;
            }
        }

        // Properties of the runtime type, so members declared only on a derived DTO are found too.
        var properties = _baseClassCache.GetProperties(objDTO.GetType()).ToList()
            .Select(x => x.Value);

        //For Arrays of objects get first and set values of properties
        foreach (var arrayName in metaData.Where(emdf => !string.IsNullOrWhiteSpace(emdf.ArrayBaseProperty))
                     .GroupBy(emdf => emdf.ArrayBaseProperty)
                     .Where(mdgroup => mdgroup.Any()).Select(mdgroup => mdgroup.Key))
        {
            var propInf =
                properties.Where(pi => pi.Name == arrayName.Replace(typeName + ".", ""));

            if (propInf.Any() && GetArray(idx, objDTO, checkControlChanged, parentType,
                    propInf.Single()))
                listOnThisLine = false;
        }

        // Nested complex properties are matched by key: with typeName "Order", a key
        // "Order.Address" matches property Address, and the recursion uses "Order.Address" as its
        // path and cache key.
        foreach (var complexmdf in ExcelMetadata().ComplexProperties.Where(md =>
                     (md.KeyRoot ?? "") == (typeName ?? "")))
        {
            var props = properties.Where(pi => typeName + "." + pi.Name == (complexmdf.Key() ?? ""));
            if (props.Any())
            {
                // The nested object is read from the property and filled in place; the property
                // must already hold an instance, because nothing here creates one.
                var isEmptyNewList = GetComplexType(idx, props.Single().GetValue(objDTO, null),
                    checkControlChanged,
                    parentType + "." + props.Single().Name);
                if (isEmptyNewList.isNewList)
                    newListOnThisLine = true;
                if (isEmptyNewList.isEmpty)
                    listOnThisLine = false;
            }
        }

        // Optional hook called after every level of the recursion with the DTO, the row and the
        // type path.
        ExtraDetailsInvoke?.Invoke(objDTO, idx, parentType);
        return (!listOnThisLine, newListOnThisLine);
    }

    /// <summary>
    /// Replaces or creates the list property and appends every non-null value from the field's
    /// range, one per line. The row index of the caller plays no part. Creating the list requires
    /// the property type to have a parameterless constructor.
    /// </summary>
    private void GetSubList(ExcelMetaDataField excelMeta, object objDTO, string thisPropertyName)
    {
        var pi = _baseClassCache.GetProperty(objDTO.GetType(), thisPropertyName);
        var subList = (IList)pi.GetValue(objDTO);
        if (subList == null)
            subList = (IList)Activator.CreateInstance(pi.PropertyType);
        // Assigned back even when the list already existed, so a freshly created list is attached
        // to the DTO.
        pi.SetValue(objDTO, subList, BindingFlags.SetProperty, null, null, null);

        var rangeSize = RangeGroupStatus().StatusList[excelMeta.PropertyName.FullName()].RangeSize;
        for (var lnOffset = 1; lnOffset <= rangeSize; lnOffset++)
        {
            var value = GetValue(lnOffset, excelMeta);
            if (value != null)
                subList.Add(value);
        }
    }

    /// <summary>
    /// Reads one field for row idx into objDTO, either into a CLR property or, when no such
    /// property exists, into the BusinessDTO CustomValues dictionary. It tracks the raw text in
    /// LastValues to spot a changed control value and to carry forward blanks. It returns whether
    /// the final value is null and whether a new list starts. When checkControlChanged is true, the
    /// comparison and carry-forward are skipped.
    /// </summary>
    private (bool isEmpty, bool isNewList) GetPropertyIntoDTO(ExcelMetaDataField excelMeta, int idx, object objDTO,
        bool checkControlChanged, string thisPropertyName)
    {
        var newList = false;
        var lastValue = string.Empty;
        object value;
        var populated = false;

        //Get the property information for the type's property
        var pi = _baseClassCache.GetProperty(objDTO.GetType(), thisPropertyName);

        // Without a CLR property the conversion follows the metadata PropertyType; with one it
        // follows the CLR property type. Either way lastValue receives the raw string read.
        if (pi == null)
            value = GetValue(idx, excelMeta, ref lastValue);
        else
            value = GetValue(idx, excelMeta, pi.PropertyType, ref lastValue);

        // Both operands are evaluated; a null here can be a missing range, a blank cell or a value
        // type that the conversion switch does not handle.
        if (!BlankCarriesForward & value == null)
        {
            if (excelMeta.IsMandatory)
                throw new ExceleratorMandatoryDataMissing(excelMeta.RangeName, idx);
        }

        if (value != null)
        {
            if (pi == null)
            {
                // A field with no matching property can only be kept in CustomValues, so any DTO
                // that is not a BusinessDTO is rejected.
                if (!(objDTO is BusinessDTO businessDto))
                    throw new ExceleratorException("Property not found for metadata item:" +
                                                   excelMeta.Key());

                var host = businessDto.CustomValues;
                if (host.ContainsKey(thisPropertyName))
                    host[thisPropertyName] = value;
                else
                    host.Add(thisPropertyName, value);
            }
            else
            {
                // CLR properties are not set yet, so the carry-forward step below can still
                // replace the value before the single SetValue.
                populated = true;
            }
        }

        if (!checkControlChanged)
        {
            var specialProperties = excelMeta.ExcelData;
            // The first read of a field on a load has no stored value, so it always signals a new
            // list.
            if (LastValues.ContainsKey(excelMeta.PropertyName.FullName()))
            {
                var previous = LastValues[excelMeta.PropertyName.FullName()];
                //If this is a start of list indicator, allow the first value through...
                if (!string.IsNullOrEmpty(lastValue) && previous.ToString() != lastValue &&
                    specialProperties.SpecialProperties.HasFlag(ExcelSpecialProperties.IsControlRange))
                    newList = true;

                // A blank cell takes the previous row's raw string. The property is then set from
                // that string through the binder (a custom value keeps the string), not from a
                // converted value.
                if (string.IsNullOrWhiteSpace(lastValue) & excelMeta.ExcelData.CarryForwardBlanks)
                {
                    value = previous;
                    populated = true;
                }
            }
            else
            {
                newList = true;
            }
        }

        if (populated)
        {
            // A carried-forward field with no CLR property goes to CustomValues, as a read one does.
            if (pi == null)
            {
                ((BusinessDTO)objDTO).CustomValues[thisPropertyName] = value;
            }
            else
            {
                // The binder is told the current range, so conversion errors raised while setting
                // the property can refer to it.
                var binder = new ExcelBinder { CurrentRange = excelMeta.RangeName };

                pi.SetValue(objDTO, value, BindingFlags.SetProperty, binder, null, null);
            }
        }

        // A control range keeps its last non-blank string, so blank rows under a control value
        // neither start a new list nor lose the value that later rows compare against.
        if (excelMeta.ExcelData.SpecialProperties.HasFlag(ExcelSpecialProperties.IsControlRange))
        {
            if (!LastValues.ContainsKey(excelMeta.PropertyName.FullName()))
                LastValues[excelMeta.PropertyName.FullName()] = lastValue;
            else if (!string.IsNullOrWhiteSpace(lastValue) &&
                     LastValues.ContainsKey(excelMeta.PropertyName.FullName()))
                LastValues[excelMeta.PropertyName.FullName()] = lastValue;
        }
        else
        {
            // Other fields always store this row's raw string, even when it is blank.
            if (LastValues.ContainsKey(excelMeta.PropertyName.FullName()))
                LastValues[excelMeta.PropertyName.FullName()] = lastValue;
            else
                LastValues.Add(excelMeta.PropertyName.FullName(), lastValue);
        }

        // The null test uses Visual Basic object comparison rather than a reference check.
        return (Operators.ConditionalCompareObjectEqual(value, null, false), newList);
    }

    /// <summary>
    ///     Used to get a list of objects. The method will add items to the list as long as there is data
    /// </summary>
    /// <param name="idx"></param>
    /// <param name="objDTO"></param>
    /// <param name="alwaysCreate"></param>
    /// <param name="parentType"></param>
    /// <param name="propInf"></param>
    /// <returns></returns>
    private bool GetArray(int idx, object objDTO, bool alwaysCreate, string parentType,
        PropertyInfo propInf)
    {
        var listOnThisLine = true;
        //Get the property information for the type's property
        var propType = propInf.PropertyType;

        if (!(propType.IsGenericType && propType.GetGenericTypeDefinition() == typeof(List<>)))
            throw new ExceleratorException(
                "Array attribute configured against property that is not a list");

        //Get the list from the DTO
        var collectionObject = (IList)propInf.GetValue(objDTO, null);
        if (collectionObject == null)
        {
            collectionObject = (IList)propType.GetConstructor(new Type[0]).Invoke(new object[0]);
            propInf.SetValue(objDTO, collectionObject, null);
        }

        // Update any null fields inside the array
        var propName = new PropertyName(parentType, propInf.Name);

        // Members are matched by their ArrayBaseProperty against the full name built from
        // parentType and the property name.
        var ramembers = ExcelMetadata().Where(excelMetaDataField =>
            (excelMetaDataField.ArrayBaseProperty ?? "") == (propName.FullName() ?? "")).ToList();

        // Maps ArrayIndex to its element, so several members with the same index fill one shared
        // element during this call.
        var offsetsDone = new Dictionary<int, object>();

        //if the list is the list of objects, create new DTOs as neccessary and populate
        var genericList = propType.GetGenericArguments();

        //Create a list of objects of the list type. 
        var currentList = genericList[0];

        if (Conversions.ToBoolean(IsArrayElem(currentList)))
        {
            foreach (var excelMetaDataField in ramembers)
                if (RangeGroupStatus().PropertyExists(excelMetaDataField.PropertyName.FullName()))
                {
                    var arPropName =
                        new ArrayPropNameBuilder(excelMetaDataField.PropertyName.FullName());

                    object currentPropType;

                    if (!offsetsDone.ContainsKey(arPropName.ArrayIndex))
                    {
                        // The element type needs a parameterless constructor; ArrayOffset records
                        // the index so that PutArrayElement can match the element again when
                        // writing.
                        currentPropType = currentList.GetConstructor(new Type[0]).Invoke(new object[0]);
                        ((IArrayElement)currentPropType).ArrayOffset = arPropName.ArrayIndex;

                        collectionObject.Add(currentPropType);
                        offsetsDone.Add(arPropName.ArrayIndex, currentPropType);
                    }
                    else
                    {
                        currentPropType = offsetsDone[arPropName.ArrayIndex];
                    }

                    if (excelMetaDataField.IsMandatory)
                        if (!RangeGroupStatus().PropertyExists(excelMetaDataField.PropertyName))
                            throw new ExceleratorMandatoryRangeMissing(excelMetaDataField);

                    // Readonly members are skipped; alwaysCreate is passed through as
                    // checkControlChanged.
                    if (currentPropType != null && !excelMetaDataField.IsReadonly)
                        if (!GetPropertyIntoDTO(excelMetaDataField, idx, currentPropType,
                                alwaysCreate,
                                arPropName.PropertyName).isEmpty)
                            listOnThisLine = false;
                }
        }

        return !listOnThisLine;
    }

    /// <summary>
    /// Receives the DTO, the row index and the type path after each GetComplexType level has been
    /// filled.
    /// </summary>
    public Action<object, int, string> ExtraDetailsInvoke { get; set; }

    /// <summary>
    /// Creates a DTO of the group's type and fills it from row index. It returns null when the
    /// group has no lines, when the row lies beyond the group's size and alwaysCreate is false, or
    /// when neither alwaysCreate nor a new control value asks for a record. SourceId is 0 for a
    /// one-line group and the row index otherwise; for example, row 4 of a 20-line group gives
    /// SourceId 4.
    /// </summary>
    protected virtual object GetValuesForDTO(ref int index, bool alwaysCreate,
        GroupMetaData groupMetaData)
    {
        var dtoType = groupMetaData.DTOType;

        var dto = (IEditableBusinessObject)CreateDTO(dtoType);

        var dontAddRecord = false;
        var maxSizeForGroup = RangeGroupStatus().GroupSizes[groupMetaData.Level];
        if (maxSizeForGroup <= 0)
            return null;
        // With a one-line header group, rows after the first return null unless the caller forces
        // creation.
        if (index > maxSizeForGroup & !alwaysCreate) return null;

        // Only the isNewList element is used here; a row with values but an unchanged control
        // field yields no new record.
        if (GetComplexType(index, dto, alwaysCreate, dtoType.Name).isNewList)
            dontAddRecord = true;

        if (alwaysCreate | dontAddRecord)
        {
            dto.SourceId = maxSizeForGroup == 1 ? 0 : index;
            return dto;
        }

        return null;
    }


    /// <summary>
    /// Returns null when the metadata holds no entry for "parentType.PropertyName".
    /// </summary>
    protected ExcelMetaDataField GetMetadataForProperty(PropertyInfo propInf, string parentType)
    {
        ExcelMetaDataField excelMetaDataField = null;
        var propName = new PropertyName(parentType, propInf.Name);

        if (ExcelMetadata().Contains(propName.FullName()))
            excelMetaDataField = ExcelMetadata()[propName.FullName()];
        return excelMetaDataField;
    }

    /// <summary>
    /// The expression is turned into a full property name and looked up in the metadata; the result
    /// is converted by the metadata PropertyType, and a blank cell gives null unless
    /// BlankRangeExists.
    /// </summary>
    public object GetValue<TDTO>(int index, Expression<Func<TDTO, object>> expression)
    {
        var stringValue = string.Empty;
        return GetValue(index, ExcelMetadata()[ExUtils.GetFullPropertyName(expression)],
            ref stringValue);
    }

    /// <summary>
    /// Substitutes defaultIfNull when the range is missing from the sheet or the cell is blank.
    /// </summary>
    public object GetValue<TDTO>(int index, Expression<Func<TDTO, object>> expression, object defaultIfNull)
    {
        var stringValue = string.Empty;
        var returnValue = GetValue(index, ExcelMetadata()[ExUtils.GetFullPropertyName(expression)],
            ref stringValue);
        if (returnValue == null)
            return defaultIfNull;
        return returnValue;
    }

    public object GetValue(int index, ref string propertyName)
    {
        var stringValue = string.Empty;
        return GetValue(index, ExcelMetadata()[propertyName], ref stringValue);
    }

    /// <summary>
    /// The result is cast by unboxing, so TReturn must match the boxed type exactly; an Integer
    /// field read as long throws InvalidCastException, and a null result throws for a non-nullable
    /// value type.
    /// </summary>
    public TReturn GetValue<TReturn>(int index, ref string propertyName)
    {
        var stringValue = string.Empty;
        return (TReturn)GetValue(index, ExcelMetadata()[propertyName], ref stringValue);
    }


    public TReturn GetValue<TReturn, TDTO>(int index, Expression<Func<TDTO, object>> expression)
    {
        var stringValue = string.Empty;
        return (TReturn)GetValue(index, ExcelMetadata()[ExUtils.GetFullPropertyName(expression)],
            ref stringValue);
    }

    public object GetValue(int index, ExcelMetaDataField excelMeta)
    {
        var stringValue = string.Empty;
        return GetValue(index, excelMeta, ref stringValue);
    }


    internal TReturn GetValue<TReturn>(int index, ExcelMetaDataField excelMeta)
    {
        var stringValue = string.Empty;
        return GetValue<TReturn>(index, excelMeta, ref stringValue);
    }


    /// <summary>
    /// Used by ProcessLine for Double key ranges. A missing range or a blank cell without
    /// BlankRangeExists gives default(TReturn), for example 0 for double, and conversion goes
    /// through ConvertGotValue.
    /// </summary>
    private TReturn GetValue<TReturn>(int index, ExcelMetaDataField excelMeta,
        ref string stringValue)
    {
        stringValue = string.Empty;

        if (!GetValueAsString(index, excelMeta, ref stringValue))
            return default(TReturn);

        if (string.IsNullOrEmpty(stringValue) & !excelMeta.ExcelData.BlankRangeExists)
            return default(TReturn);

        return (TReturn)ConvertGotValue(excelMeta, stringValue);
    }

    /// <summary>
    /// Maps both Decimal and Double to a double and treats any other property type, including Long,
    /// as invalid. An ExceleratorException is rethrown with " in " and the range name appended to
    /// its message; SetStringToBoolean throws a plain Exception, which is rethrown without the
    /// range name.
    /// </summary>
    private object ConvertGotValue(ExcelMetaDataField excelMeta, string stringValue)
    {
        try
        {
            switch (excelMeta.PropertyType)
            {
                case PropertyType.Boolean:
                    return SetStringToBoolean(stringValue);
                case PropertyType.String:
                    return stringValue;
                case PropertyType.Decimal:
                case PropertyType.Double:
                    return SetStringToDouble(stringValue, excelMeta.ExcelData.DecimalPlaces);
                case PropertyType.Date:
                    return SetStringToDate(stringValue);
                case PropertyType.Integer:
                    return SetStringToInt(stringValue);
                default:
                    throw new SystemExceleratorException("Invalid property type");
            }
        }
        catch (ExceleratorException exc)
        {
            throw new ExceleratorException(exc.Message + " in " +
                                           excelMeta
                                               .RangeName); //If there is an exception in setting the value, it will most likely be from user data, so a meaningful exception is neccessary
        }
        catch (Exception ex)
        {
            throw ex;
        }
    }

    /// <summary>
    /// Reads a value converted to the CLR type T. When the spreadsheet layer supports typed reads,
    /// the cell is read directly as T; otherwise the processed string is converted here. Nullable
    /// types are unwrapped first, and an unhandled CLR type yields null. stringValue receives the
    /// text form, which callers use for blank checks and carry-forward.
    /// </summary>
    public object GetValue(int index, ExcelMetaDataField excelMeta, Type T, ref string stringValue)
    {
        stringValue = string.Empty;

        if (SpreadsheetIO.SupportsGetValueByType)
        {
            var returnValue = GetValueByType(index, excelMeta, T, ref stringValue);
            // On the typed path, stringValue is the converted result's ToString, or stays empty
            // when the result is null.
            if (string.IsNullOrEmpty(stringValue) & !excelMeta.ExcelData.BlankRangeExists)
                return null;

            return returnValue;
        }

        if (!GetValueAsString(index, excelMeta, ref stringValue))
            return null;

        if (string.IsNullOrEmpty(stringValue) & !excelMeta.ExcelData.BlankRangeExists)
            return null;

        //nullables catered for
        var useT = T;
        // A nullable enum is unwrapped to its enum type, and the enum branch below is not reached
        // for it.
        if (Nullable.GetUnderlyingType(T) != null)
            useT = T.GetGenericArguments()[0];
        else //if it's not a nullable type then maybe it's an enum, we dont handle enums with the switch below
            if (T.IsEnum)
                return SetStringToEnum(T, stringValue);

        try
        {
            object result = null;
            switch (useT)
            {
                case var _ when useT == typeof(string):
                    result = stringValue;
                    break;
                case var _ when useT == typeof(double):
                    var d = SetStringToDouble(stringValue, excelMeta.ExcelData.DecimalPlaces);
                    // A double is rounded only when the metadata says Decimal, using banker's
                    // rounding.
                    result = excelMeta.PropertyType == PropertyType.Decimal
                        ? Math.Round(d,
                            excelMeta.ExcelData.DecimalPlaces,
                            MidpointRounding.ToEven)
                        : d;
                    break;
                case var _ when useT == typeof(DateTime):
                    result = SetStringToDate(stringValue);
                    break;
                case var _ when useT == typeof(int):
                    result = SetStringToInt(stringValue);
                    break;
                case var _ when useT == typeof(long):
                    result = SetStringToLong(stringValue);
                    break;
                case var _ when useT == typeof(short):
                    result = SetStringToInt(stringValue);
                    break;
                case var _ when useT == typeof(bool):
                    result = SetStringToBoolean(stringValue);
                    break;
                case var _ when useT == typeof(decimal):
                    var m = Convert.ToDecimal(SetStringToDouble(stringValue,
                        excelMeta.ExcelData.DecimalPlaces));
                    // Banker's rounding at two places turns 2.345m into 2.34 and 2.355m into 2.36.
                    result = excelMeta.PropertyType == PropertyType.Decimal
                        ? Math.Round(m,
                            excelMeta.ExcelData.DecimalPlaces,
                            MidpointRounding.ToEven)
                        : m;
                    break;
            }

            return result;
        }
        catch(Exception e)
        {
            // Any conversion failure is wrapped with the range name and the row passed in, keeping
            // the original as inner exception.
            throw new ExceleratorException(
                $"Error occurred for range:{excelMeta.RangeName} line:{index} {e.Message}",
                e);
        }
    }

    public object GetValueByType(int index, ExcelMetaDataField excelMeta, Type T, ref string stringValue)
    {
        if (!RangeGroupStatus()
                .PropertyExists(excelMeta.PropertyName))
            return null;

        var lineIndex = RangeGroupStatus().StatusList[excelMeta.PropertyName.FullName()]
            .UsedAsHeader
            ? 1
            : index;

        var rangeSize = RangeGroupStatus().StatusList[excelMeta.PropertyName.FullName()].RangeSize;
        if (rangeSize < lineIndex)
            throw new AccessBeyondEndOfRangeException(excelMeta.RangeName, lineIndex, rangeSize);

        var fullRangeName = RangeNames.FullRangeName(excelMeta);

        //nullables catered for
        var useT = T;
        if (Nullable.GetUnderlyingType(T) != null)
            useT = T.GetGenericArguments()[0];

        object result = null;
        try
        {
            switch (useT)
            {
                case var _ when useT == typeof(string):
                    result = SpreadsheetIO.GetValue<string>(lineIndex, fullRangeName);
                    break;
                case var _ when useT == typeof(double):
                    var d = SpreadsheetIO.GetValue<double>(lineIndex, fullRangeName);
                    result = excelMeta.PropertyType == PropertyType.Decimal
                        ? Math.Round(d,
                            excelMeta.ExcelData.DecimalPlaces,
                            MidpointRounding.ToEven)
                        : d;
                    break;
                case var _ when useT == typeof(DateTime):
                    result = SpreadsheetIO.GetValue<DateTime>(lineIndex, fullRangeName);
                    break;
                case var _ when useT == typeof(int):
                    result = SpreadsheetIO.GetValue<int>(lineIndex, fullRangeName);
                    break;
                case var _ when useT == typeof(long):
                    result = SpreadsheetIO.GetValue<long>(lineIndex, fullRangeName);
                    break;
                case var _ when useT == typeof(short):
                    result = SpreadsheetIO.GetValue<short>(lineIndex, fullRangeName);
                    break;
                // Enums are read as text and matched by name; an empty cell gives null instead of
                // throwing.
                case var _ when useT.IsEnum:
                    var s = SpreadsheetIO.GetValue<string>(lineIndex, fullRangeName);
                    result = string.IsNullOrEmpty(s) ? null : SetStringToEnum(useT, s);
                    break;
                case var _ when useT == typeof(bool):
                    result = SpreadsheetIO.GetValue<bool>(lineIndex, fullRangeName);
                    break;
                case var _ when useT == typeof(decimal):
                    var m = SpreadsheetIO.GetValue<decimal>(lineIndex, fullRangeName);
                    result = excelMeta.PropertyType == PropertyType.Decimal
                        ? Math.Round(m,
                            excelMeta.ExcelData.DecimalPlaces,
                            MidpointRounding.ToEven)
                        : m;
                    break;
            }
        }
        catch (Exception e)
        {
            throw new ExceleratorException(
                $"Error occurred for range:{excelMeta.RangeName} line:{index} {e.Message}",
                e);
        }

        // Callers test this text for blanks; a typed value such as 0 produces non-empty text.
        if (result != null) stringValue = result.ToString();

        return result;
    }

    /// <summary>
    /// Converts by the metadata PropertyType rather than a CLR type. Unlike ConvertGotValue, it
    /// handles Long and sends Decimal through SetStringToDecimal; any other type returns null.
    /// </summary>
    private object GetValue(int index, ExcelMetaDataField excelMeta, ref string stringValue)
    {
        stringValue = string.Empty;
        object result = null;

        if (!GetValueAsString(index, excelMeta, ref stringValue))
            return null;

        if (string.IsNullOrEmpty(stringValue) && !excelMeta.ExcelData.BlankRangeExists)
            return null;

        switch (excelMeta.PropertyType)
        {
            case PropertyType.String:
                result = stringValue;
                break;
            case PropertyType.Double:
                result = SetStringToDouble(stringValue, excelMeta.ExcelData.DecimalPlaces);
                break;
            case PropertyType.Date:
                result = SetStringToDate(stringValue);
                break;
            case PropertyType.Integer:
                result = SetStringToInt(stringValue);
                break;
            case PropertyType.Long:
                result = SetStringToLong(stringValue);
                break;
            case PropertyType.Decimal:
                result = SetStringToDecimal(stringValue, excelMeta.ExcelData.DecimalPlaces);
                break;
            case PropertyType.Boolean:
                result = SetStringToBoolean(stringValue);
                break;
        }

        return result;
    }

    private bool GetValueAsString(int index, ExcelMetaDataField excelMeta, ref string sVal)
    {
        try
        {
            sVal = string.Empty;

            //exit here if this range is not in spreadsheet
            if (!RangeGroupStatus().PropertyExists(excelMeta.PropertyName)) return false;

            var lineIndex = RangeGroupStatus().StatusList[excelMeta.PropertyName.FullName()].UsedAsHeader
                ? 1
                : index;

            var rangeSize = RangeGroupStatus().StatusList[excelMeta.PropertyName.FullName()].RangeSize;
            if (rangeSize < lineIndex)
                throw new AccessBeyondEndOfRangeException(excelMeta.RangeName, lineIndex, rangeSize);

            sVal = SpreadsheetIO.GetValue(lineIndex, RangeNames.FullRangeName(excelMeta));
        }
        catch (AccessBeyondEndOfRangeException ex)
        {
            // Caught first so that it leaves unchanged, without being wrapped by the clause below.
            throw;
        }
        catch (ExceleratorException ex)
        {
            // Other library errors get the range name, with the field description stored in Data
            // under "description".
            throw new ErrorGettingValueExException(excelMeta.RangeName, ex)
                { Data = { { "description", excelMeta.Description } } };
        }

        ProcessStringValue(index, excelMeta, ref sVal);
        return true;
    }

    /// <summary>
    /// Cleans and checks the text read for one cell. String fields in a short-date cell lose a
    /// trailing "00:00:00", and strings longer than Length are truncated or rejected. Text with
    /// line breaks is rejected for every property type unless the metadata allows them.
    /// </summary>
    private void ProcessStringValue(int index, ExcelMetaDataField excelMeta, ref string sVal)
    {
        if (excelMeta.PropertyType == PropertyType.String)
        {
            // The Length > 8 guard skips short values; the format check uses the caller's index,
            // not the header-adjusted line.
            if (SpreadsheetIO.IsShortDateFormat(RangeNames.FullRangeName(excelMeta), index))
                if (sVal.Length > 8 && sVal.EndsWith("00:00:00"))
                    sVal = sVal.Replace("00:00:00", "").TrimEnd();

            //if length has been supplied then validate it or truncate it...
            if (excelMeta.Length > 0)
                if (sVal.Length > excelMeta.Length)
                {
                    // With Length 5, "ABCDEFG" either throws here or becomes "ABCDE" below,
                    // depending on the loaded configuration.
                    if (SpreadsheetIOConfiguration.ValidateLengthOnLoad)
                        throw new ExceleratorStringOverrunException(excelMeta.RangeName, index, sVal,
                            excelMeta.Length);

                    sVal = sVal.Substring(0, excelMeta.Length);
                }
        }

        // Checks for CR, LF and the platform newline separately, so either character alone is
        // enough to reject the value.
        if (!excelMeta.ExcelData.AllowNewLineCharacters)
            if (sVal.Contains(Environment.NewLine) | sVal.Contains("\n") | sVal.Contains("\r"))
                throw new ExceleratorInvalidCharsException(excelMeta.Description, index);
    }

    /// <summary>
    /// Accepts Y, YES, TRUE and 1 as true and N, NO, FALSE and 0 as false, in any case; empty text
    /// is false, and anything else such as "maybe" throws.
    /// </summary>
    public static bool SetStringToBoolean(string stringValue)
    {
        if (string.IsNullOrEmpty(stringValue))
            return false;
        switch ((stringValue.ToUpper() ?? ""))
        {
            case "Y":
                return true;
            case "TRUE":
                return true;
            case "YES":
                return true;
            case "1":
                return true;
            case "N":
                return false;
            case "FALSE":
                return false;
            case "NO":
                return false;
            case "0":
                return false;
        }

        throw new Exception("Not a valid value : " + stringValue);
    }

    /// <summary>
    /// Visual Basic Val reads the leading numeric part, so "12abc" gives 12 and "abc" gives 0.
    /// Math.Round then rounds half to even, so "2.5" gives 2 and "3.5" gives 4.
    /// </summary>
    private long SetStringToLong(string stringValue)
    {
        try
        {
            return !string.IsNullOrEmpty(stringValue)
                ? (long)Math.Round(Conversion.Val(stringValue))
                : (long)Math.Round(0.0);
        }
        catch (InvalidCastException)
        {
            throw new ExceleratorException("Unable to convert data to long");
        }
    }

    /// <summary>
    /// Conversion.Int rounds toward negative infinity before the cast, so "2.7" gives 2 and "-2.7"
    /// gives -3; the Math.Round call changes nothing after that.
    /// </summary>
    private int SetStringToInt(string stringValue)
    {
        try
        {
            return !string.IsNullOrEmpty(stringValue)
                ? (int)Math.Round(Conversion.Int(Conversion.Val(stringValue)))
                : (int)Math.Round(0.0);
        }
        catch (InvalidCastException)
        {
            throw new ExceleratorException("Unable to convert data to integer");
        }
    }

    /// <summary>
    /// Parses through the Visual Basic decimal conversion, then returns the value as a double.
    /// Empty text gives 0.0.
    /// </summary>
    private double SetStringToDecimal(string stringValue, int decimalPlaces)
    {
        double tempDouble;
        if (!string.IsNullOrEmpty(stringValue))
        {
            try
            {
                tempDouble = (double)Conversions.ToDecimal(stringValue);
            }
            catch (InvalidCastException)
            {
                throw new ExceleratorException("Unable to convert data to decimal");
            }

            // & binds tighter than &&, so the rounding runs only when decimalPlaces is
            // non-negative and validation is on. With 2 places, "1.234" rounds to 1.23, differs
            // and throws, while "1.23" passes.
            if (decimalPlaces >= 0 & ValidateDecimalPlaces &&
                Math.Round(tempDouble, decimalPlaces, MidpointRounding.ToEven) != tempDouble)
                throw new ExceleratorException("More than " + decimalPlaces +
                                               " decimal places are not allowed");
        }
        else
            tempDouble = 0.0;

        return tempDouble;
    }

    /// <summary>
    /// Same rules as SetStringToDecimal but parses with the Visual Basic double conversion; empty
    /// text gives 0.0.
    /// </summary>
    private double SetStringToDouble(string stringValue, int decimalPlaces)
    {
        double tempDouble;
        if (!string.IsNullOrEmpty(stringValue))
        {
            try
            {
                tempDouble = Conversions.ToDouble(stringValue);
            }
            catch (InvalidCastException)
            {
                throw new ExceleratorException("Unable to convert data to double");
            }

            if (decimalPlaces >= 0 & ValidateDecimalPlaces &&
                Math.Round(tempDouble, decimalPlaces, MidpointRounding.ToEven) != tempDouble)
                throw new ExceleratorException("More than " + decimalPlaces +
                                               " decimal places are not allowed");
        }
        else
            tempDouble = 0.0;

        return tempDouble;
    }

    /// <summary>
    /// Matches enum names without regard to case; numeric text such as "1" matches no name and
    /// throws.
    /// </summary>
    private object SetStringToEnum(Type enumType, string stringValue)
    {
        foreach (var enumName in Enum.GetNames(enumType))
            if ((enumName.ToLower() ?? "") == (stringValue.ToLower() ?? ""))
                return Enum.Parse(enumType, enumName);
        throw new ExceleratorException("Invalid value " + stringValue + ".");
    }

    /// <summary>
    /// Parses with DateTime.TryParse under the current culture and drops the time part.
    /// </summary>
    private DateTime SetStringToDate(string stringValue)
    {
        DateTime tempDate;
        if (!string.IsNullOrEmpty(stringValue))
        {
            if (!DateTime.TryParse(stringValue, out tempDate))
                throw new ExceleratorException("Invalid value " + stringValue + " in date range");
            tempDate = tempDate.Date;
        }
        else
        {
            // Empty text gives the OLE Automation zero date, not DateTime.MinValue.
            tempDate = DateTime.FromOADate(0.0);
        }

        return tempDate;
    }

    private int EffIndex(int idx, ExcelMetaDataField excelMeta)
    {
        return EffIndex(idx, excelMeta.PropertyName);
    }

    private int EffIndex(int idx, PropertyName propertyName)
    {
        return EffIndex(idx, propertyName.FullName());
    }

    /// <summary>
    /// Maps a row to the line to write: header ranges always use 1, and row 0 becomes 1. For
    /// example, idx 7 gives 1 on a header range and 7 on a detail range, and idx 0 gives 1 on
    /// either.
    /// </summary>
    private int EffIndex(int idx, string propertyName)
    {
        var rs = RangeGroupStatus().StatusList[propertyName];
        var effectiveIndex = idx == 0 ? 1 : idx;
        if (rs.UsedAsHeader)
            return 1;
        return effectiveIndex;
    }

    /// <summary>
    /// Redirects a write to the field's download twin only when redirection is on, the field is not
    /// itself a mirrored download-only range, a twin exists and the twin's range is on the sheet;
    /// otherwise the field is returned unchanged.
    /// </summary>
    private ExcelMetaDataField GetExcelMetaDataFieldToPutValue(ExcelMetaDataField excelMeta)
    {
        if (PutValueInDownloadRange && !excelMeta.IsMirroredDownloadOnlyRange &&
            excelMeta.ExcelMetaDataFieldDownload != null &&
            RangeGroupStatus().PropertyExists(excelMeta.ExcelMetaDataFieldDownload.PropertyName))
            return excelMeta.ExcelMetaDataFieldDownload;
        return excelMeta;
    }

    /// <summary>
    /// Writes to the download twin, trimming trailing spaces from strings when
    /// StripSpacesOnDownload is set; the row is worked out from the twin's own header status.
    /// </summary>
    private void PutValueInDownloadOnlyRange(int idx, ExcelMetaDataField excelMeta, object value)
    {
        if (excelMeta is null) return;

        if (PutValueInDownloadRange && !excelMeta.IsMirroredDownloadOnlyRange &&
            excelMeta.ExcelMetaDataFieldDownload != null)
        {
            var downloadFullName = excelMeta.ExcelMetaDataFieldDownload.PropertyName.FullName();
            if (RangeGroupStatus().PropertyExists(downloadFullName))
            {
                if (StripSpacesOnDownload && value.GetType().Name.Equals(typeof(string).Name))
                    value = value.ToString().TrimEnd();

                PutValue(EffIndex(idx, downloadFullName), downloadFullName, value);
            }
        }
    }

    /// <summary>
    /// Each expression overload resolves the metadata field through ExcelMetadata().Item and hands
    /// the value to the matching typed overload.
    /// </summary>
    public void PutValue<T>(int idx, Expression<Func<T, object>> expression, string stringValue)
    {
        var excelMeta = ExcelMetadata().Item(expression);

        PutValue(idx, excelMeta, stringValue);
    }

    public void PutValue<T>(int idx, Expression<Func<T, object>> expression, double? doubleValue)
    {
        var excelMeta = ExcelMetadata().Item(expression);

        PutValue(idx, excelMeta, doubleValue);
    }

    public void PutValue<T>(int idx, Expression<Func<T, object>> expression, DateTime? dateValue)
    {
        var excelMeta = ExcelMetadata().Item(expression);

        PutValue(idx, excelMeta, dateValue);
    }

    public void PutValue<T>(int idx, Expression<Func<T, object>> expression, int integerValue)
    {
        var excelMeta = ExcelMetadata().Item(expression);

        PutValue(idx, excelMeta, integerValue);
    }

    public void PutValue<T>(int idx, Expression<Func<T, object>> expression, int? integerValue)
    {
        var excelMeta = ExcelMetadata().Item(expression);

        PutValue(idx, excelMeta, integerValue);
    }

    public void PutValue<T>(int idx, Expression<Func<T, object>> expression, bool boolVal)
    {
        var excelMeta = ExcelMetadata().Item(expression);

        PutValue(idx, excelMeta, boolVal);
    }

    /// <summary>
    /// Unlike the other name-based overloads, this one checks the name first and throws an
    /// ExceleratorException naming it.
    /// </summary>
    public void PutValue(int idx, string propertyName, object value)
    {
        if (!ExcelMetadata().Contains(propertyName))
            throw new ExceleratorException("Attempt to put value to range. " +
                                           propertyName + " not found in Excel metadata");
        PutValue(idx, ExcelMetadata()[propertyName], value);
    }

    private void PutNothingValue(int idx, ExcelMetaDataField excelMeta)
    {
        PutNothingValue(idx, excelMeta.PropertyName.FullName());
    }

    /// <summary>
    /// Writes an empty string, which blanks the cell, only when the range is on the sheet.
    /// </summary>
    private void PutNothingValue(int idx, string propertyName)
    {
        if (RangeGroupStatus().PropertyExists(propertyName))
            PutValue(idx, propertyName, string.Empty);
    }

    /// <summary>
    /// Dispatches a boxed value to the overload for its runtime type; null blanks the cell. A long
    /// is written through the decimal overload, and any runtime type not listed here matches no
    /// branch, so nothing is written.
    /// </summary>
    public void PutValue(int idx, ExcelMetaDataField excelMeta, object value)
    {
        if (value == null)
        {
            PutNothingValue(idx, excelMeta);
            return;
        }

        if (value is string)
            PutValue(idx, excelMeta, Conversions.ToString(value));
        else if (value is DateTime)
            PutValue(idx, excelMeta, Conversions.ToDate(value));
        else if (value is DateTime?)
            PutValue(idx, excelMeta, value);
        else if (value is double)
            PutValue(idx, excelMeta, Conversions.ToDouble(value));
        else if (value is decimal)
            PutValue(idx, excelMeta, Conversions.ToDecimal(value));
        else if (value is int)
            PutValue(idx, excelMeta, Conversions.ToInteger(value));
        else if (value is bool)
            PutValue(idx, excelMeta, Conversions.ToBoolean(value));
        else if (value is short)
            PutValue(idx, excelMeta, Conversions.ToShort(value));
        else if (value is long) PutValue(idx, excelMeta, (decimal)Conversions.ToLong(value));
    }

    /// <summary>
    /// The final string write that other overloads reach. A null string is ignored, leaving the
    /// cell as it was. The target may be redirected to the download twin, whose name then drives
    /// the existence check and the row from EffIndex. Trailing spaces are trimmed when
    /// StripSpacesOnDownload is set.
    /// </summary>
    public void PutValue(int idx, string propertyName, string stringValue)
    {
        if (stringValue == null)
            return;

        //check if putting value in download range is enabled and that this is not a download only range and it has a download range
        var excelMeta = GetExcelMetaDataFieldToPutValue(ExcelMetadata()[propertyName]);

        propertyName = excelMeta.PropertyName.FullName();


        if (RangeGroupStatus().PropertyExists(propertyName))
        {
            var sValue = stringValue;
            if (StripSpacesOnDownload)
                sValue = stringValue.TrimEnd();
            SpreadsheetIO.PutValue(EffIndex(idx, propertyName),
                RangeNames.FullRangeName(excelMeta), sValue);
        }
    }

    private void PutValueInDownloadOnlyRange(int idx, string propertyName, object value)
    {
        PutValueInDownloadOnlyRange(idx, ExcelMetadata()[propertyName], value);
    }

    public void PutValue(int idx, ExcelMetaDataField excelMeta, bool boolValue)
    {
        if (excelMeta is null)
            return;

        // "Y" and "N" are both accepted back by SetStringToBoolean on load.
        var stringValue = boolValue ? "Y" : "N";

        PutValue(idx, excelMeta, stringValue);
    }

    public void PutValue(int idx, ExcelMetaDataField excelMeta, string stringValue)
    {
        if (excelMeta is null) return;

        PutValue(idx, excelMeta.PropertyName.FullName(), stringValue);
    }

    public void PutValue(int idx, string propertyName, DateTime? dateValue)
    {
        PutValue(idx, ExcelMetadata()[propertyName], dateValue);
    }

    /// <summary>
    /// A null date blanks the cell, whereas null doubles, decimals and ints write a zero.
    /// </summary>
    public void PutValue(int idx, ExcelMetaDataField excelMeta, DateTime? dateValue)
    {
        if (dateValue != null)
            PutValue(idx, excelMeta, (DateTime)dateValue);
        else
            PutNothingValue(idx, excelMeta);
    }

    public void PutValue(int idx, string propertyName, DateTime dateValue)
    {
        PutValue(idx, ExcelMetadata()[propertyName], dateValue);
    }

    /// <summary>
    /// The row comes from the original field's header status, while the range written and the
    /// existence check come from the possibly redirected field.
    /// </summary>
    public void PutValue(int idx, ExcelMetaDataField excelMeta, DateTime dateValue)
    {
        var fullName = excelMeta.PropertyName.FullName();

        excelMeta = GetExcelMetaDataFieldToPutValue(excelMeta);

        if (RangeGroupStatus().PropertyExists(excelMeta.PropertyName))
            SpreadsheetIO.PutValue(EffIndex(idx, fullName), RangeNames.FullRangeName(excelMeta), dateValue);
    }

    public void PutValue(int idx, string propertyName, double? doubleValue)
    {
        PutValue(idx, ExcelMetadata()[propertyName], doubleValue);
    }

    /// <summary>
    /// A null double writes the text "0.0" instead of blanking the cell.
    /// </summary>
    public void PutValue(int idx, ExcelMetaDataField excelMeta, double? doubleValue)
    {
        if (doubleValue != null)
            PutValue(idx, excelMeta.PropertyName.FullName(), (double)doubleValue);
        else
            PutValue(idx, excelMeta.PropertyName.FullName(), "0.0");
    }

    /// <summary>
    /// The existence check uses the original name while the range written comes from the possibly
    /// redirected field. The value is written with ToString after any BeforePutDouble change.
    /// </summary>
    public void PutValue(int idx, string propertyName, double doubleValue)
    {
        var excelMeta = GetExcelMetaDataFieldToPutValue(ExcelMetadata()[propertyName]);

        BeforePutDouble?.Invoke(idx, excelMeta, ref doubleValue);

        if (RangeGroupStatus().PropertyExists(propertyName))
            SpreadsheetIO.PutValue(EffIndex(idx, propertyName),
                RangeNames.FullRangeName(excelMeta),
                doubleValue.ToString());
    }

    public void PutValue(int idx, ExcelMetaDataField excelMeta, double doubleValue)
    {
        PutValue(idx, excelMeta.PropertyName.FullName(), doubleValue);
    }

    public void PutValue(int idx, string propertyName, decimal? decimalValue)
    {
        PutValue(idx, ExcelMetadata()[propertyName], decimalValue);
    }

    public void PutValue(int idx, ExcelMetaDataField excelMeta, decimal? decimalValue)
    {
        if (decimalValue != null)
            PutValue(idx, excelMeta.PropertyName.FullName(), (decimal)decimalValue);
        else
            PutValue(idx, excelMeta.PropertyName.FullName(), "0.0");
    }

    /// <summary>
    /// The value goes through a double so that the same BeforePutDouble handler applies; a decimal
    /// with more significant digits than a double holds comes back rounded.
    /// </summary>
    public void PutValue(int idx, string propertyName, decimal decimalValue)
    {
        var excelMeta = GetExcelMetaDataFieldToPutValue(ExcelMetadata()[propertyName]);

        var doubleValue = (double)decimalValue;
        BeforePutDouble?.Invoke(idx, excelMeta, ref doubleValue);
        decimalValue = (decimal)doubleValue;

        if (RangeGroupStatus().PropertyExists(propertyName))
            SpreadsheetIO.PutValue(EffIndex(idx, propertyName),
                RangeNames.FullRangeName(excelMeta),
                decimalValue.ToString());
    }

    public void PutValue(int idx, ExcelMetaDataField excelMeta, decimal decimalValue)
    {
        PutValue(idx, excelMeta.PropertyName.FullName(), decimalValue);
    }

    public void PutValue(int idx, string propertyName, int? intValue)
    {
        PutValue(idx, ExcelMetadata()[propertyName], intValue);
    }

    /// <summary>
    /// A null int writes "0".
    /// </summary>
    public void PutValue(int idx, ExcelMetaDataField excelMeta, int? intValue)
    {
        if (intValue != null)
            PutValue(idx, excelMeta, (int)intValue);
        else
            PutValue(idx, excelMeta.PropertyName.FullName(), "0");
    }

    public void PutValue(int idx, string propertyName, int intValue)
    {
        var excelMeta = GetExcelMetaDataFieldToPutValue(ExcelMetadata()[propertyName]);

        if (RangeGroupStatus().PropertyExists(propertyName))
            SpreadsheetIO.PutValue(EffIndex(idx, propertyName),
                RangeNames.FullRangeName(excelMeta),
                intValue.ToString());
    }

    public void PutValue(int idx, ExcelMetaDataField excelMeta, int intValue)
    {
        PutValue(idx, excelMeta.PropertyName.FullName(), intValue);
    }

    public int RecordsFound => _recordsFound;

    /// <summary>
    /// SetKeyRangeValue runs first and throws when no usable key range exists, in which case the
    /// configuration is not loaded.
    /// </summary>
    public void InitializeBeforeLoad()
    {
        SetKeyRangeValue();

        SpreadsheetIOConfiguration = SpreadsheetIOConfigurationProvider.GetSpreadsheetIOSettings();
    }

    /// <summary>
    /// Needs a parameterless constructor; every BusinessDTO gets a new Guid in SourceId2, so two
    /// DTOs read from the same row still differ.
    /// </summary>
    private object CreateDTO(Type type)
    {
        var newObj = Activator.CreateInstance(type);
        if (newObj is BusinessDTO newBusObj)
        {
            newBusObj.SourceId2 = Guid.NewGuid();
        }

        return newObj;
    }

    /// <summary>
    /// Called with the group's DTO type and the new DTO; when it returns true the DTO is not added
    /// to its parent. It still becomes the current DTO for its level, so children read under it
    /// attach to it and do not appear in the returned tree.
    /// </summary>
    public Func<Type, object, bool> ExcludeDTO { get; set; }

    /// <summary>
    /// Builds the DTO tree for the sheet, with the root at level 0. Each row that ProcessLine
    /// accepts is read once per transaction group, lowest level first, and every new DTO is
    /// attached under the current DTO of the level above. Example with orders at level 0 and lines
    /// at level 1: row 1 creates an order and a line; row 2 with the same order number adds only a
    /// line; row 3 with a new number starts a new order.
    /// </summary>
    public T LoadSheet<T>()
    {
        var result = (IMainBusinessObject)CreateDTO(typeof(T));

        Dictionary<int, IEditableBusinessObject> hierarchy = new();

        var createdDtos = new List<int>();

        InitializeBeforeLoad();

        // Enumerable.Max throws on an empty sequence, so the metadata must define at least one
        // transaction group.
        var maxGroupLevel = ExcelMetadata().TransactionGroups
            .Select(grpLevel => grpLevel.Level).Max();

        _recordsFound = 0;

        hierarchy.Add(0, (IEditableBusinessObject)result);

        // Clearing both caches keeps metadata filters and carry-forward values from an earlier
        // load or write out of this one.
        _excelMetaDataByType.Clear();
        LastValues.Clear();

        var lines = RangeGroupStatus().LargestRangeSize;
        for (var idx = 1; idx <= lines; idx++)
        {
            // Rows without key data are skipped and are not counted in RecordsFound.
            if (!ProcessLine(idx))
                continue;

            if (idx % 100 == 0) ProcessingRow?.Invoke($"Reading row: {idx}");

            var metadataList = ExcelMetadata().TransactionGroups;
            // Parents are handled before children on the same row, so hierarchy[level - 1] already
            // holds this row's parent when a child is built.
            var list = metadataList.OrderBy(group => group.Level);
            foreach (var thisGroup in list)
            {
                var level = thisGroup.Level;
                var currentGroupSize = RangeGroupStatus().GroupSizes[level];

                if (level < 0)
                    continue;

                IEditableBusinessObject dto = null;

                // A non-deepest level with no lines on the sheet gets one empty DTO, created on
                // the first processed row, so that deeper levels still have a parent to attach to.
                if (RangeGroupStatus().GroupSizes[level] <= 0 & level < maxGroupLevel)
                {
                    if (!createdDtos.Contains(level))
                    {
                        DTOBaseUtils.DebugPrint("Creating empty dto for level " + level);
                        dto = (IEditableBusinessObject)CreateDTO(thisGroup.DTOType);
                        createdDtos.Add(level);
                    }
                }
                else
                if (currentGroupSize >= 0)
                {
                    // Forces creation for the deepest level on every row, and for any level that
                    // has no current DTO yet. The deepest level is never stored in hierarchy, so
                    // it is always forced; other levels get a new DTO only when a control range
                    // changes.
                    var parentChild = level == metadataList.Count - 1 || !hierarchy.ContainsKey(level);
                    DTOBaseUtils.DebugPrint($"Getting values for level {level} row{idx}");
                    dto = (IEditableBusinessObject)GetValuesForDTO(ref idx, parentChild,
                        thisGroup);
                }

                if (dto is not null)
                {
                    if (level > 0 && hierarchy[level - 1] is not null &&
                        hierarchy[level - 1].Children != null)
                    {
                        if (ExcludeDTO is null || !ExcludeDTO(thisGroup.DTOType, dto))
                        {
                            hierarchy[level - 1].Children.AddChild(dto);
                        }
                        
                        //we've just added a new dto so any existing last values for child level need to be cleared
                        var childParent = list.ElementAtOrDefault(level + 1);
                        if (childParent != null)
                        {
                            foreach (var key in _lastValues.Keys.ToList())
                            {
                                if (key.Contains(childParent.TypeName))
                                {
                                    _lastValues.Remove(key);
                                }
                            }
                        }
                    }

                    // The deepest level is never stored, since nothing attaches beneath it.
                    if (hierarchy.ContainsKey(level))
                        hierarchy[level] = dto;
                    else if (level < maxGroupLevel)
                        hierarchy.Add(level, dto);
                }
            }

            _recordsFound++;
        }

        return (T)hierarchy[0];
    }

    protected void OnStartBulkPopulating(object objDTO)
    {
        _eventPublisher?.Publish(new BulkSpreadsheetProcessingEvent(true));
    }

    protected void OnEndBulkPopulating(object objDTO)
    {
        _eventPublisher?.Publish(new BulkSpreadsheetProcessingEvent(false));
    }

    /// <summary>
    /// Writes a single DTO graph from row 1. The end event is published in the finally block, so
    /// listeners see the bulk phase end even when a write throws.
    /// </summary>
    public void PutDTOToSheet(object objDTO)
    {
        try
        {
            OnStartBulkPopulating(objDTO);

            var arrayIndex = 1;

            LastValues.Clear();
            _excelMetaDataByType.Clear();
            PutValuesForComplexType(ref arrayIndex, objDTO,
                RangeGroupStatus().LargestRangeSize,
                objDTO.GetType().Name);
        }
        finally
        {
            OnEndBulkPopulating(objDTO);
        }
    }

    /// <summary>
    /// idx is a 1-based row that is advanced past everything written, so the caller can continue
    /// after the list. Before each item it checks the row against the largest range. For example,
    /// idx 3, ten items and 8 lines: the error reports 12 rows needed against 8 when idx reaches 9.
    /// </summary>
    public void PutDTOListToSheet(IList objList, ref int idx)
    {
        var maxLine = RangeGroupStatus().LargestRangeSize;

        var startIdx = idx - 1;

        if (idx <= 0)
            throw new ExceleratorException("System error PutDTOListToSheet should have idx > 0");

        try
        {
            OnStartBulkPopulating(objList);

            LastValues.Clear();
            _excelMetaDataByType.Clear();
            foreach (var thisDto in objList)
            {
                if (idx > maxLine)
                    throw new ExceleratorDataExceedsRangeSizeException(startIdx + objList.Count, maxLine);

                // A DTO whose nested lists already advanced idx returns false, so one extra row is
                // added only for a DTO that wrote no list.
                if (PutValuesForComplexType(ref idx, thisDto,
                        RangeGroupStatus().LargestRangeSize,
                        thisDto.GetType().Name))
                    idx += 1;
            }
        }
        finally
        {
            OnEndBulkPopulating(objList);
        }
    }

    /// <summary>
    /// Publishes no bulk events and keeps the per-type metadata cache, which may still hold entries
    /// built by GetComplexType.
    /// </summary>
    public bool PutDTOToSheet(object objDTO, ref int idx)
    {
        LastValues.Clear();
        return PutValuesForComplexType(ref idx, objDTO,
            RangeGroupStatus().LargestRangeSize,
            objDTO.GetType().Name);
    }

    /// <summary>
    /// Writes one DTO at row idx: its own fields, then nested complex properties on the same row,
    /// then each list property, whose items take consecutive rows starting at idx. Returns true
    /// when no list property had items. Example: an order with three lines at idx 5 puts order
    /// fields on row 5 and lines on rows 5, 6 and 7, leaves idx at 8 and returns false.
    /// </summary>
    private bool PutValuesForComplexType(ref int idx, object objDTO, int maxLine, string parentType)
    {
        var newListOnThisLine = false;
        var typeName = parentType;


        // Unlike the read path, this filter keeps only fields whose range is on the sheet; a type
        // path already cached by GetComplexType keeps its read-side entries.
        if (!_excelMetaDataByType.ContainsKey(typeName))
            _excelMetaDataByType.Add(typeName,
                ExcelMetadata().Where(excelMetaDataField1 =>
                    (excelMetaDataField1.KeyRoot ?? "") == (typeName ?? "") &&
                    RangeGroupStatus().StatusList.Contains(excelMetaDataField1.PropertyName.FullName())));

        foreach (var thisMeta in _excelMetaDataByType[typeName])
        {
            if (thisMeta.IsMandatory)
                if (!RangeGroupStatus().PropertyExists(thisMeta.PropertyName))
                    throw new ExceleratorMandatoryRangeMissing(thisMeta);

            // Readonly fields are written here although the read path skips them; company fields
            // are not written.
            if (thisMeta.IsSublist)
                PutSubList(objDTO, idx, thisMeta);
            else if (!string.IsNullOrWhiteSpace(thisMeta.ArrayBaseProperty))
                PutArrayElement(ref idx, objDTO, maxLine, parentType, thisMeta);
            else if (!thisMeta.IsCompanyProperty)
                PutProperty(objDTO, idx, thisMeta.Name, thisMeta);
        }

        var properties = _baseClassCache.GetProperties(objDTO.GetType()).ToList().Select(x => x.Value);

        foreach (var complexmdf in ExcelMetadata().ComplexProperties.Where(md =>
                     (md.KeyRoot ?? "") == (typeName ?? "")))
        {
            var pis = properties.Where(pi => typeName + "." + pi.Name == (complexmdf.Key() ?? ""));
            // The nested object shares idx by ref, so lists inside it also move the caller's row.
            if (pis.Count() != 0)
                PutValuesForComplexType(ref idx, pis.Single().GetValue(objDTO, null), maxLine,
                    parentType + "." + pis.ElementAtOrDefault(0).Name);
        }

        foreach (var md in ExcelMetadata().ListProperties.Where(md => (md.KeyRoot ?? "") == (typeName ?? "")))
            if (PutListFromDTO(objDTO, ref idx, maxLine, md.Name))
                newListOnThisLine = true;

        return !newListOnThisLine;
    }

    private void PutSubList(object objDTO, int idx, ExcelMetaDataField excelMeta)
    {
        var pi = _baseClassCache.GetProperty(objDTO.GetType(), excelMeta.Name);
        var rangeSize = RangeGroupStatus().StatusList[excelMeta.PropertyName.FullName()].RangeSize;
        var list = (IList)pi.GetValue(objDTO);
        if (list != null)
        {
            for (var lnOffset = 1; lnOffset <= rangeSize; lnOffset++)
            {
                if (list == null || lnOffset > list.Count)
                    PutValue(lnOffset, excelMeta, "");
                else
                    PutValue(lnOffset, excelMeta, list[lnOffset - 1]);
            }

            if (list.Count > rangeSize)
                throw new ExceleratorSublistRangeTooSmallException(excelMeta.RangeName, list.Count, rangeSize);
        }
    }

    /// <summary>
    /// Reads the value from the CLR property or, when there is none, from CustomValues. A null
    /// value writes nothing, so the cell keeps whatever it held before.
    /// </summary>
    private void PutProperty(object objDTO, int idx, string thisPropertyName, ExcelMetaDataField excelMeta)
    {
        //Get the property information for the type's property
        var pi = _baseClassCache.GetProperty(objDTO.GetType(), thisPropertyName);

        object value = null;
        if (pi == null)
        {
            if (!(objDTO is BusinessDTO businessDTO))
                throw new ExceleratorException("Property not found for metadata item:" +
                                               excelMeta.Key());

            var host = businessDTO.CustomValues;
            if (host.ContainsKey(thisPropertyName))
                value = host[thisPropertyName];
        }
        else
        {
            value = pi.GetValue(objDTO, null);
            CheckCanBeHeaderValueNotChanged(excelMeta, value);
        }

        if (value != null)
            PutValue(idx, excelMeta, value);
    }


    /// <summary>
    ///     Puts the values of a list of objects to the sheet starting off at index defined by arrayindex value
    /// </summary>
    /// <param name="objDTO"></param>
    /// <param name="idx"></param>
    /// <param name="maxline"></param>
    /// <param name="thisPropertyName"></param>
    /// <returns></returns>
    private bool PutListFromDTO(object objDTO, ref int idx, int maxline, string thisPropertyName)
    {
        var result = false;

        //Get the property information for the type's property
        var pi = _baseClassCache.GetProperty(objDTO.GetType(), thisPropertyName);

        if (pi != null)
        {
            //Get the list from the DTO
            var collectionObject = (ICollection)pi.GetValue(objDTO, null);

            if (collectionObject != null)
                foreach (var item in collectionObject)
                {
                    result = true;

                    if (idx > maxline)
                        throw new ExceleratorDataExceedsRangeSizeException(collectionObject.Count, maxline);

                    if (PutValuesForComplexType(ref idx, item, maxline, item.GetType().Name))
                        idx += 1;
                }
        }

        return result;
    }

    /// <summary>
    /// Finds the collection named by the member's array property and writes, on row idx, the member
    /// from each element whose ArrayOffset equals the member's ArrayIndex; idx itself is not moved.
    /// </summary>
    private void PutArrayElement(ref int idx, object objDTO, int maxLine, string parentType,
        ExcelMetaDataField excelMeta)
    {
        var pMfieldName = new ArrayPropNameBuilder(excelMeta.PropertyName.FullName());

        var pi = _baseClassCache.GetProperty(objDTO.GetType(), pMfieldName.ArrayPropertyName);

        if (pi != null)
        {
            //Get the list from the DTO
            var collectionObject = pi.GetValue(objDTO, null);
            if (collectionObject is null) return;

            var propType = pi.PropertyType;

            if (!(propType.IsGenericType && propType.GetGenericTypeDefinition() == typeof(List<>)))
                throw new ExceleratorException(
                    "Array attribute configured against property that is not a list");

            var currentList = propType.GetGenericArguments()[0];

            if (Conversions.ToBoolean(IsArrayElem(currentList)))
                foreach (var item in (IEnumerable)collectionObject)
                    if (((IArrayElement)item).ArrayOffset ==
                        pMfieldName.ArrayIndex) //this should match with offset in the arraybaseproperty
                        PutProperty(item, idx, pMfieldName.PropertyName, excelMeta);
        }
    }

    /// <summary>
    /// Returns a boxed bool that callers convert with Conversions.ToBoolean. The test compares
    /// interface full names instead of types.
    /// </summary>
    private object IsArrayElem(Type listItemType)
    {
        var result = false;
        foreach (var implementedInterface in listItemType.GetInterfaces()
                     .Where(implementedInterface =>
                         (implementedInterface.FullName ?? "") == (typeof(IArrayElement).FullName ?? "")))
            result = true;
        return result;
    }


    /// <summary>
    /// A header range has one cell, so every DTO written to it must carry the same value. The first
    /// value is stored, and a later value that differs under Visual Basic comparison throws. For
    /// example, writing "A" then "B" to a header range throws on "B"; fields that are not headers
    /// are not checked.
    /// </summary>
    private void CheckCanBeHeaderValueNotChanged(ExcelMetaDataField excelMeta, object value)
    {
        var lookup = excelMeta.PropertyName.FullName();
        if (RangeGroupStatus().StatusList.Contains(lookup) && RangeGroupStatus().StatusList[lookup].UsedAsHeader)
            //key and value are the same in header
            if (!LastValues.ContainsKey(lookup))
            {
                LastValues.Add(lookup, value);
            }
            else
            {
                if (Conversions.ToBoolean(Operators.ConditionalCompareObjectNotEqual(value,
                        LastValues[lookup], false)))
                    throw new ExceleratorException(string.Format(
                        "Downloading to a detail range {0} in a single cell but multiple values",
                        lookup));
            }
    }

    public void ClearRange<T>(Expression<Func<T, object>> expression)
    {
        var propertyName = ExUtils.GetFullPropertyName(expression);
        ClearRange(ref propertyName);
    }

    public void ClearRange<T>(Expression<Func<T, object>> expression, int idx)
    {
        var propertyName = ExUtils.GetFullPropertyName(expression);
        ClearRange(ref propertyName, idx);
    }

    /// <summary>
    /// Clears the whole range when it is on the sheet; any failure is rethrown with a message
    /// naming only the property.
    /// </summary>
    public void ClearRange(ref string propertyName)
    {
        try
        {
            var excelMeta = ExcelMetadata()[propertyName];
            if (RangeGroupStatus().PropertyExists(excelMeta.PropertyName))
                SpreadsheetIO.ClearRange(RangeNames.FullRangeName(excelMeta));
        }
        catch (Exception ex)
        {
            throw new ExceleratorException("Error in ClearRange for range name:" + propertyName);
        }
    }

    public void ClearRange(ref string propertyName, int idx)
    {
        try
        {
            var excelMeta = ExcelMetadata()[propertyName];

            ClearRange(excelMeta.PropertyName, idx);
        }
        catch (Exception ex)
        {
            throw new ExceleratorException("Error in ClearRange for range name:" + propertyName);
        }
    }

    /// <summary>
    /// Clears only row idx of the range, and only when the range is on the sheet.
    /// </summary>
    private void ClearRange(PropertyName propertyName, int idx)
    {
        try
        {
            if (RangeGroupStatus().PropertyExists(propertyName))
                SpreadsheetIO.ClearRange(RangeNames.FullRangeName(propertyName.FullName()), idx);
        }
        catch (Exception ex)
        {
            throw new ExceleratorException("Error in ClearRange for range name:" +
                                           propertyName.FullName());
        }
    }

    public void ClearAllRanges()
    {
        ClearAllRanges(false, true, false);
    }

    public void ClearAllRanges(bool notHeader)
    {
        ClearAllRanges(notHeader, true, false);
    }

    /// <summary>
    /// With idx above 0, clears that row in every range on the sheet and ignores the other flags.
    /// Otherwise notHeader limits clearing to ranges of more than one line that are not sublists,
    /// and false clears every range. Metadata is looked up for every status entry first, so an
    /// entry without metadata makes the lookup fail before any check.
    /// </summary>
    public void ClearAllRanges(bool notHeader, bool notSageCompany, bool notHeaderDetail, int idx = -1)
    {
        foreach (var order in RangeGroupStatus().StatusList)
        {
            var propertyName = order.PropertyName;

            var excelMeta = ExcelMetadata()[propertyName.FullName()];
            var fullName = RangeNames.FullRangeName(excelMeta);
            var propertyLookup = propertyName.FullName();

            if (idx > 0)
            {
                ClearRange(propertyName, idx);
                continue;
            }

            if (notHeader)
            {
                if (RangeGroupStatus().StatusList[propertyLookup].RangeSize > 1 && excelMeta.IsSublist == false)
                    SpreadsheetIO.ClearRange(fullName);
            }
            else if (!notHeader)
            {
                SpreadsheetIO.ClearRange(fullName);
            }
        }
    }

    /// <summary>
    /// Reports the first range holding a selected cell; offset becomes the first selected cell's
    /// row value, or -1 when no range has a selection.
    /// </summary>
    public ExcelMetaDataField InAnyRange(ref int offset)
    {
        (ExcelMetaDataField emdf, RangeStatus rstat, List<(int, int)> soff) = InAnyRangeWithStatus();
        if (emdf == null)
        {
            offset = -1;
            return null;
        }

        offset = soff[0].Item1;
        return emdf;
    }

    /// <summary>
    /// Ranges are tested in status-list order and the first with any selected cell wins; with none,
    /// all three parts are null.
    /// </summary>
    public (ExcelMetaDataField rangeStatusInfoItemMeta, RangeStatus rangeStatus, List<(int row, int col)>) InAnyRangeWithStatus()
    {
        (ExcelMetaDataField emdf, RangeStatus rstat, List<(int, int)> soff) result = (null, null, null);

        foreach (var order in RangeGroupStatus().StatusList)
        {
            var emdf = ExcelMetadata().GetItem(order.PropertyName.FullName());
            var soff = SpreadsheetIO.SelectedCellsInRange(RangeNames.FullRangeName(emdf));
            if (soff != null && soff.Count > 0)
            {
                result.emdf = ExcelMetadata().GetItem(order.PropertyName.FullName());
                result.rstat = order;
                result.soff = soff;
                return result;
            }
        }

        return result;
    }

    public ExcelMetaDataField GetKeyRangeMeta()
    {
        return _keyRangeMeta;
    }

    /// <summary>
    /// Unlike GetKeyRangeMeta, sets the key range up on first use instead of returning null.
    /// </summary>
    public ExcelMetaDataField GetKeyRange()
    {
        if (_keyRangeMeta is null) SetKeyRangeValue();

        return _keyRangeMeta;
    }

    /// <summary>
    /// Treats any magnitude below 1e-10 as zero, so 1e-11 counts as empty while 0.001 does not.
    /// </summary>
    public static bool IsZero(double num)
    {
        return Math.Abs(num) < 1e-10;
    }

    /// <summary>
    /// Decides whether a row holds data. The primary key range is tried first when it is not a
    /// header, or when exactly two group sizes exist. With no usable primary key and a single-key
    /// setup it throws. Otherwise row 1 can use a header primary key, and later rows try each
    /// non-header extra key range until one is not blank. A Double key holding zero counts as empty
    /// when IgnoreZeroValues is set.
    /// </summary>
    private bool ProcessLine(int rowIndex)
    {
        var result = false;
        if (_keyStatus != null && (!_keyStatus.UsedAsHeader || RangeGroupStatus().GroupSizes.Count == 2))
        {
            if (IgnoreZeroValues & _keyRangeMeta.PropertyType == PropertyType.Double)
            {
                result = !IsZero(GetValue<double>(rowIndex, _keyRangeMeta));
            }
            else
            {
                var value = string.Empty;
                GetValueAsString(rowIndex, _keyRangeMeta, ref value);
                result = !string.IsNullOrWhiteSpace(value);
            }
        }
        else if (!_isMultipleKeyRanges)
        {
            throw new AllKeyRangesAreHeadersException(
                "Key Range " + ExcelMetadata().KeyRange + " is being used a a header",
                ExcelMetadata().KeyRange);
        }

        if (!result)
            if (_isMultipleKeyRanges || _keyStatus != null)
            {
                // A header key has one cell, so only row 1 can test it; that result is returned
                // without trying the extra ranges.
                if (_keyStatus != null && _keyStatus.UsedAsHeader && rowIndex == 1)
                {
                    if (IgnoreZeroValues && _keyRangeMeta.PropertyType == PropertyType.Double)
                    {
                        result = !IsZero(GetValue<double>(rowIndex, _keyRangeMeta));
                    }
                    else
                    {
                        var value = string.Empty;
                        GetValueAsString(rowIndex, _keyRangeMeta, ref value);
                        result = !string.IsNullOrWhiteSpace(value);
                    }

                    return result;
                }

                foreach (var thisMeta in _multiRangeList)
                    if (!_multiKeyStatus[thisMeta.PropertyName.FullName()].UsedAsHeader)
                    {
                        if (IgnoreZeroValues && thisMeta.PropertyType == PropertyType.Double)
                        {
                            result = !IsZero(GetValue<double>(rowIndex, thisMeta));
                        }
                        else
                        {
                            var value = string.Empty;
                            GetValueAsString(rowIndex, thisMeta, ref value);
                            result = !string.IsNullOrWhiteSpace(value);
                        }

                        if (result)
                            return result;
                    }
            }

        return result;
    }

    /// <summary>
    /// Chooses the key ranges for ProcessLine. Without per-group keys it uses KeyRange plus
    /// ExtraKeyRanges, throwing when neither is set, when KeyRange is not on the sheet, or when
    /// every key range found is a header. With per-group keys, groups are scanned from the deepest
    /// level up; non-header ranges on the sheet are collected, and the first found, from the
    /// deepest level that has one, becomes the primary key.
    /// </summary>
    public void SetKeyRangeValue()
    {
        _multiKeyStatus.Clear();
        _multiRangeList.Clear();

        _keyStatus = null;

        if (ExcelMetadata().NewExtraKeyRanges.Count == 0)
        {
            if (string.IsNullOrWhiteSpace(ExcelMetadata().KeyRange) &&
                ExcelMetadata().ExtraKeyRanges.Count == 0) throw new KeyRangeNotSetExException();

            // Without a main key range, _keyStatus stays null and the extra key ranges alone
            // find the rows.
            if (!string.IsNullOrWhiteSpace(ExcelMetadata().KeyRange))
            {
                if (!RangeGroupStatus().StatusList.Contains(ExcelMetadata().KeyRange))
                {
                    var excelMeta = ExcelMetadata()[ExcelMetadata().KeyRange];
                    throw new KeyRangeMissingExException(excelMeta.RangeName + "(" +
                                                         excelMeta.ExcelData.Description + ")");
                }

                _keyStatus = RangeGroupStatus().StatusList[ExcelMetadata().KeyRange];
                _keyRangeMeta = ExcelMetadata()[ExcelMetadata().KeyRange];
            }

            var foundKeyRange = _keyStatus != null;

            // Set whenever extra key ranges are configured, even if none of them is on the sheet.
            _isMultipleKeyRanges = ExcelMetadata().ExtraKeyRanges.Count > 0;
            foreach (var s in ExcelMetadata().ExtraKeyRanges)
                if (RangeGroupStatus().StatusList.Contains(s))
                {
                    var keyStat = RangeGroupStatus().StatusList[s];

                    _multiKeyStatus.Add(keyStat);

                    _multiRangeList.Add(ExcelMetadata()[s]);
                    if (!keyStat.UsedAsHeader) foundKeyRange = true;
                }

            if (!foundKeyRange) throw new ExceleratorException("All key ranges are headers");

            return;
        }

        foreach (var currTrnsGrp in ExcelMetadata().TransactionGroups.OrderByDescending(x => x.Level))
        {
            var groupSizes = RangeGroupStatus().GroupSizes;
            if (!groupSizes.Any())
                throw new ExceleratorException("Group sizes have not been initialised.");

            // Groups with no lines on the sheet add no keys, even if keys are configured for them.
            if (groupSizes[currTrnsGrp.Level] > 0 &&
                ExcelMetadata().NewExtraKeyRanges.ContainsKey(currTrnsGrp.TypeName))
                foreach (var s in ExcelMetadata().NewExtraKeyRanges[currTrnsGrp.TypeName])
                    if (RangeGroupStatus().StatusList.Contains(s))
                    {
                        var keyStat = RangeGroupStatus().StatusList[s];
                        if (!keyStat.UsedAsHeader)
                        {
                            _multiKeyStatus.Add(keyStat);

                            if (_keyStatus == null)
                            {
                                _keyStatus = keyStat;
                                _keyRangeMeta = ExcelMetadata()[s];
                            }

                            _multiRangeList.Add(ExcelMetadata()[s]);
                            if (_multiRangeList.Count > 1) _isMultipleKeyRanges = true;
                        }
                    }
        }

        if (_keyStatus is null) throw new ExceleratorException("No key range (for any level) found on the sheet");
    }

    /// <summary>
    /// Row counts come from the spreadsheet layer for the full range name; the string overload
    /// passes the name as given, while the others resolve metadata first.
    /// </summary>
    public int GetRowCount<T>(Expression<Func<T, object>> expression)
    {
        return GetRowCount(ExcelMetadata().Item(expression).PropertyName);
    }

    public int GetRowCount(string propertyName)
    {
        return SpreadsheetIO.GetRowCount(RangeNames.FullRangeName(propertyName));
    }

    public int GetRowCount(PropertyName propertyName)
    {
        var excelMeta = ExcelMetadata().GetItem(propertyName.FullName());
        return SpreadsheetIO.GetRowCount(RangeNames.FullRangeName(excelMeta));
    }

    private void RaisePuttingDataEvent()
    {
    }

    public List<string> GetRangeValues<T>(Expression<Func<T, object>> expression)
    {
        return GetRangeValues(ExUtils.GetFullPropertyName(expression));
    }

    public int GetRangeExtent<T>(Expression<Func<T, object>> expression)
    {
        return GetRangeExtent(ExUtils.GetFullPropertyName(expression));
    }

    public List<(int, string)> GetRangeValuesForActiveCells<T>(Expression<Func<T, object>> expression,
        int minSelection)
    {
        return GetRangeValuesForActiveCells(ExUtils.GetFullPropertyName(expression), minSelection);
    }

    public object GetActiveRangeValue()
    {
        return SpreadsheetIO.GetActiveRangeValue();
    }

    /// <summary>
    /// Returns the rows of the current selection inside the range with their non-blank text; blank
    /// cells are dropped. Null comes back when the selection yields no cells, and an empty list
    /// when every selected cell is blank.
    /// </summary>
    public List<(int, string)> GetRangeValuesForActiveCells(string rangeName, int minSelection)
    {
        if (!ExcelMetadata().Contains(rangeName))
            throw new ExceleratorException("Attempt to get value for range. " +
                                           rangeName + " not found in Excel metadata");
        var metaData = ExcelMetadata()[rangeName];
        var r = SpreadsheetIO.GetSelectionRangeValues(RangeNames.FullRangeName(metaData.PropertyName.FullName()),
            minSelection);
        if (r != null && r.Count > 0)
        {
            List<(int, string)> ret = new();

            foreach (var rowValue in r)
            {
                if (rowValue.Item2 != null && !string.IsNullOrWhiteSpace(Conversions.ToString(rowValue.Item2)))
                    ret.Add((rowValue.Item1, rowValue.Item2.ToString()));
            }

            return ret;
        }

        return null;
    }

    /// <summary>
    /// The value array may be 1-based. The loop runs to the upper bound, and the result is
    /// converted to a count of rows up to the last non-null cell. Trailing blanks are not counted.
    /// </summary>
    public int GetRangeExtent(string rangeName)
    {
        // Example with a 1-based array of 5 rows whose first column holds values in rows 1 and 3:
        // result ends at 3 and 3 is returned; with no values it returns 0.
        var tempValues = SpreadsheetIO.GetRangeValues(RangeNames.FullRangeName(rangeName));

        var lowerBound = tempValues.GetLowerBound(1);

        //it is possible that the cell at the end of this range could be empty, but subranges might not be 
        //so we'll get the top of this...
        var result = lowerBound - 1;

        var colIdx = tempValues.GetLowerBound(1);
        for (var i = lowerBound; i <= tempValues.GetUpperBound(0); i++)
            if (tempValues[i, colIdx] != null)
                result = i;

        return result + 1 - tempValues.GetLowerBound(1);
    }

    public int GetLastValueInRange<T>(Expression<Func<T, object>> expression, ref object lastValue)
    {
        return GetLastValueInRange(ExUtils.GetFullPropertyName(expression), ref lastValue, -1);
    }

    public int GetLastValueInRange<T>(Expression<Func<T, object>> expression, ref object lastValue,
        int belowOffset)
    {
        return GetLastValueInRange(ExUtils.GetFullPropertyName(expression), ref lastValue, belowOffset);
    }

    /// <summary>
    /// Returns -1 with a null value when the range is not on the sheet. A one-cell range returns 1
    /// or 0 depending on whether its text is blank. Otherwise the first column is scanned up to
    /// belowOffset, treated as an array row index, when it is not negative. Example: values in rows
    /// 2 and 6 of a 1-based array with belowOffset 4 return 2, and lastValue holds row 2's cell.
    /// </summary>
    private int GetLastValueInRange(string propertyName, ref object lastValue, int belowOffset)
    {
        if (!RangeGroupStatus().PropertyExists(propertyName))
        {
            lastValue = null;
            return -1;
        }

        var rs = RangeGroupStatus().StatusList[propertyName];
        var rangeName = ExcelMetadata()[propertyName].RangeName;


        //normal situations
        if (rs.RangeSize == 1)
        {
            lastValue = GetValue(1, ref propertyName);
            if (!string.IsNullOrWhiteSpace(Conversions.ToString(lastValue)))
                return 1;

            return 0;
        }

        var tempValues = SpreadsheetIO.GetRangeValues(RangeNames.FullRangeName(rangeName));
        if (tempValues is null) return 0;

        var lowerBound = tempValues.GetLowerBound(1);

        //it is possible that the cell at the end of this range could be empty, but subranges might not be 
        //so we'll get the top of this...
        var result = lowerBound - 1;

        var colIdx = tempValues.GetLowerBound(1);
        var upper = tempValues.GetUpperBound(0);
        var endRowIdx = belowOffset >= 0
            ? Math.Min(upper, belowOffset)
            : upper;

        lastValue = null;

        for (var i = lowerBound; i <= endRowIdx; i++)
        {
            var rowVal = tempValues[i, colIdx];
            if (rowVal != null)
            {
                result = i;
                lastValue = rowVal;
            }
        }

        return result + 1 - tempValues.GetLowerBound(1);
    }

    /// <summary>
    /// Returns the first column's text up to the last non-null cell, filling gaps with empty
    /// strings. Example: rows holding "a", null, "b", null give "a", "", "b"; a leading null gives
    /// an empty first entry.
    /// </summary>
    public List<string> GetRangeValues(string rangeName)
    {
        var tempValues = SpreadsheetIO.GetRangeValues(RangeNames.FullRangeName(rangeName));

        var lowerBound = tempValues.GetLowerBound(1);
        var result = new List<string>();

        //it is possible that the cell at the end of this range could be empty, but subranges might not be 
        //so we'll get the top of this...
        var currentLine = lowerBound - 1;

        var colIdx = tempValues.GetLowerBound(1);
        for (var i = lowerBound; i <= tempValues.GetUpperBound(0); i++)
        {
            var value = tempValues[i, colIdx];
            if (value != null)
            {
                for (; currentLine < i - 1; currentLine++) result.Add(string.Empty);

                result.Add(value.ToString());
                currentLine = i;
            }
        }

        return result;
    }

    public (int offset, string errMsg) SelectRange(PropertyName propertyName)
    {
        // A range missing from the sheet returns offset 0 with an empty message and selects
        // nothing.
        if (RangeGroupStatus().PropertyExists(propertyName))
            return SpreadsheetIO.SelectRange(RangeNames.FullRangeName(propertyName.FullName()));
        return (0, "");
    }

    public void SelectLineOnSheet(int offset)
    {
        // Selects the row through whichever range the status marks as the multi-line range
        // present; with none, nothing is selected.
        var multiLinePresentRange = RangeGroupStatus().GetMultiLinePresentRange();

        if (multiLinePresentRange != null)
            SpreadsheetIO.SelectRow(RangeNames.FullRangeName(multiLinePresentRange.FullName()), offset);
    }

    /// <summary>
    /// Caches properties by type, so same-named types of other namespaces are kept apart.
    /// </summary>
    private class PropertyCache
    {
        private readonly Dictionary<Type, Dictionary<string, PropertyInfo>> _typePropInfo = new();

        /// <summary>
        /// Returns null for a name that is not among the type's public properties, which callers
        /// such as PutProperty take to mean a CustomValues field.
        /// </summary>
        public PropertyInfo GetProperty(Type type, string propertyName)
        {
            PropertyInfo cachedInfo = null;
            GetProperties(type).TryGetValue(propertyName, out cachedInfo);

            return cachedInfo;
        }

        public Dictionary<string, PropertyInfo> GetProperties(Type type)
        {
            Dictionary<string, PropertyInfo> cachedInfo = null;
            if (!_typePropInfo.TryGetValue(type, out cachedInfo))
            {
                // Type.GetProperties with no flags lists public instance and static properties,
                // including inherited ones, each filed under its plain name.
                cachedInfo = type.GetProperties().ToDictionary(propInf => propInf.Name);
                _typePropInfo.Add(type, cachedInfo);
            }

            return cachedInfo;
        }
    }
}
