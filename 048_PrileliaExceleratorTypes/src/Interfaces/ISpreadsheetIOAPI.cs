/*
 * Declares the contract for moving values between a spreadsheet's named ranges and DTO objects,
 * one row index at a time. A field is addressed in three ways: a lambda over a DTO type, a
 * property-name string, or an ExcelMetaDataField. Each read or write therefore has an overload for
 * each addressing form and value type. Whole objects pass through LoadSheet<T> and the
 * PutDTOToSheet family, and the boolean and delegate properties shape how values are read and
 * written.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq.Expressions;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Ranges;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface ISpreadsheetIOAPI
    {
        event ProcessingRowEventHandler ProcessingRow;
        delegate void ProcessingRowEventHandler(string message);

        event BeforePutDoubleEventHandler BeforePutDouble;
        /// <summary>
        /// The ref string lets a handler substitute the text, and the field is named by a
        /// property-name string.
        /// </summary>
        delegate void BeforePutValueEventHandler(int idx, string propertyName, ref string stringValue);
        /// <summary>
        /// The ref double lets a BeforePutDouble handler replace the value it receives; the field
        /// arrives as its metadata object.
        /// </summary>
        delegate void BeforePutDoubleEventHandler(int idx, ExcelMetaDataField excelMeta, ref double doubleValue);

        bool ValidateDecimalPlaces { get; set; }
        bool PutValueInDownloadRange { get; set; }
        bool StripSpacesOnDownload { get; set; }
        bool BlankCarriesForward { get; set; }
        bool IgnoreZeroValues { get; set; }
        Action<object, int, string> ExtraDetailsInvoke { get; set; }
        int RecordsFound { get; }

        Func<Type, object, bool> ExcludeDTO { get; set; }
        
        #region GetValue
        object GetValue<TDTO>(int index, Expression<Func<TDTO, object>> expression);
        object GetValue<TDTO>(int index, Expression<Func<TDTO, object>> expression, object defaultIfNull);
        
        /// <summary>
        /// propertyName is passed by ref, so the implementation may overwrite the caller's
        /// variable; pass a copy if the original text is needed afterwards.
        /// </summary>
        object GetValue(int index, ref String propertyName);
        TReturn GetValue<TReturn>(int index, ref String propertyName);
        TReturn GetValue<TReturn, TDTO>(int index, Expression<Func<TDTO, object>> expression);
        
        object GetValue(int index, ExcelMetaDataField excelMeta);
        /// <summary>
        /// The target type arrives as a runtime Type, not a type argument, and the ref string lets
        /// text flow back to the caller.
        /// </summary>
        object GetValue(int index, ExcelMetaDataField excelMeta, Type T, ref String stringValue);
        object GetValueByType(int index, ExcelMetaDataField excelMeta, Type T, ref String stringValue);

        #endregion GetValue
        
        #region PutValue
        /// <summary>
        /// A bare null as the value here is a compile error, since it converts equally well to
        /// string, double?, DateTime? and int?; cast it to the wanted type.
        /// </summary>
        void PutValue<T>(int idx, Expression<Func<T, object>> expression, string stringValue);
        
        void PutValue<T>(int idx, Expression<Func<T, object>> expression, double? doubleValue);
        void PutValue<T>(int idx, Expression<Func<T, object>> expression, DateTime? dateValue);
        void PutValue<T>(int idx, Expression<Func<T, object>> expression, int integerValue);
        void PutValue<T>(int idx, Expression<Func<T, object>> expression, int? integerValue);
        void PutValue<T>(int idx, Expression<Func<T, object>> expression, bool boolVal);

        /// <summary>
        /// Chosen only when no typed overload fits the argument's static type, for example a value
        /// held in an object variable.
        /// </summary>
        void PutValue(int idx, string propertyName, object value);
        void PutValue(int idx, ExcelMetaDataField excelMeta, object value);

        void PutValue(int idx, string propertyName, string stringValue);
        void PutValue(int idx, ExcelMetaDataField excelMeta, bool boolValue);
        void PutValue(int idx, ExcelMetaDataField excelMeta, string stringValue);

        void PutValue(int idx, string propertyName, DateTime? dateValue);
        void PutValue(int idx, ExcelMetaDataField excelMeta, DateTime? dateValue);

        void PutValue(int idx, string propertyName, DateTime dateValue);
        void PutValue(int idx, ExcelMetaDataField excelMeta, DateTime dateValue);

        
        void PutValue(int idx, string propertyName, double? doubleValue);
        void PutValue(int idx, ExcelMetaDataField excelMeta, double? doubleValue);
        
        void PutValue(int idx, string propertyName, double doubleValue);
        void PutValue(int idx, ExcelMetaDataField excelMeta, double doubleValue);

        void PutValue(int idx, string propertyName, decimal? decimalValue);
        void PutValue(int idx, ExcelMetaDataField excelMeta, decimal? decimalValue);

        void PutValue(int idx, string propertyName, decimal decimalValue);
        void PutValue(int idx, ExcelMetaDataField excelMeta, decimal decimalValue);

        void PutValue(int idx, string propertyName, int? intValue);
        void PutValue(int idx, ExcelMetaDataField excelMeta, int? intValue);

        void PutValue(int idx, string propertyName, int intValue);
        void PutValue(int idx, ExcelMetaDataField excelMeta, int intValue);

        #endregion PutValue

        
        void InitializeBeforeLoad();
        /// <summary>
        /// The result type is set only by the caller's type argument, since no parameter carries
        /// it.
        /// </summary>
        T LoadSheet<T>();
        void PutDTOToSheet(Object objDTO);
        /// <summary>
        /// Takes the row index by ref, so the implementation can hand a changed index back for the
        /// caller's next call.
        /// </summary>
        bool PutDTOToSheet(Object objDTO, ref int idx);
        void PutDTOListToSheet(IList objList, ref int idx);
        
        void ClearRange<T>(Expression<Func<T, object>> expression);
        void ClearRange<T>(Expression<Func<T, object>> expression, int idx);
        void ClearRange(ref String propertyName);
        void ClearRange(ref String propertyName, int idx);
        void ClearAllRanges();
        void ClearAllRanges(bool notHeader);
        /// <summary>
        /// The -1 default is supplied from the static type at the call site, so calls made through
        /// an implementing class use that class's default instead.
        /// </summary>
        void ClearAllRanges(bool notHeader, bool notSageCompany, bool notHeaderDetail, int idx = -1);
        
        /// <summary>
        /// offset is passed by ref, letting the implementation return a position alongside the
        /// returned metadata.
        /// </summary>
        ExcelMetaDataField InAnyRange(ref int offset);
        (ExcelMetaDataField rangeStatusInfoItemMeta,RangeStatus rangeStatus,List<(int row,int col)>) 
            InAnyRangeWithStatus();
        
        //Spreadsheet Level
        #region GetRange Values
        ExcelMetaDataField GetKeyRangeMeta();
        ExcelMetaDataField GetKeyRange();
        void SetKeyRangeValue();
        #endregion GetRange Values

        //Sheet Level
        #region GetRange Values
        int GetRowCount<T>(Expression<Func<T, object>> expression);
        int GetRowCount(String propertyName);
        int GetRowCount(PropertyName propertyName);
        List<String> GetRangeValues<T>(Expression<Func<T, object>> expression);
        List<String> GetRangeValues(String rangeName);
        int GetRangeExtent<T>(Expression<Func<T, object>> expression);
        int GetRangeExtent(String rangeName);
        object GetActiveRangeValue();
        List<(Int32 idx, String stringValue)> GetRangeValuesForActiveCells<T>(Expression<Func<T, object>> expression, Int32 minSelection);
        List<(Int32 idx, String stringValue)> GetRangeValuesForActiveCells(String rangeName, Int32 minSelection);
        /// <summary>
        /// Returns an int and also writes through the ref lastValue argument, so one call yields
        /// two results.
        /// </summary>
        int GetLastValueInRange<T>(Expression<Func<T, object>> expression, ref object lastValue);
        int GetLastValueInRange<T>(Expression<Func<T, object>> expression, ref object lastValue, int belowOffset);
        #endregion GetRange Values

        
        #region Select Range Based on Offset
        (int offset,String errMsg) SelectRange(PropertyName propertyName);
        void SelectLineOnSheet(int offset);
        #endregion Select Range Based on Offset
    }
}
