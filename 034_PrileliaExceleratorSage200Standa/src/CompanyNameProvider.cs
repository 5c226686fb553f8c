/*
 * Resolves which Sage company the current work refers to. A company name entered in the workbook's
 * company field takes precedence; otherwise the company chosen from the menu is used. A preload
 * event can freeze the answer, so GetSelectedCompany returns the stored name without reading the
 * sheet until an event with CancelCache set releases it. An entered name that matches no available
 * company raises an error.
 */
using System;
using System.Linq;
using Autofac.Events;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.API.Types.MetaData;
using Prilelia.API.Types.Models;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;

public class CompanyNameProvider : ICompanyNameProvider, IHandleEvent<PreloadCompanyEvent>
{
    readonly IReadonlyExcelMetaDataCache _excelMetaDataCache;
    readonly ISpreadsheetIOAPI _spreadsheetIOAPI;
    readonly IReadonlyRangeGroupStatusCache _rangeGroupStatusCache;
    readonly IProductState _productState;
    readonly ISageApplication _sageApplication;
    bool _companyPreloaded;
    string _preloadedCompany;
    /// <summary>
    /// The company metadata field is looked up once and then reused; while none is found, the
    /// lookup repeats on each call.
    /// </summary>
    ExcelMetaDataField _companyRange;

    public CompanyNameProvider(IReadonlyExcelMetaDataCache excelMetaDataCache, ISpreadsheetIOAPI spreadsheetIOAPI, IReadonlyRangeGroupStatusCache rangeGroupStatusCache, IProductState productState, ISageApplication sageApplication)
    {
        _excelMetaDataCache = excelMetaDataCache ?? throw new ArgumentNullException("excelMetaDataCache");
        _spreadsheetIOAPI = spreadsheetIOAPI ?? throw new ArgumentNullException("spreadsheetIOAPI");
        _rangeGroupStatusCache = rangeGroupStatusCache ?? throw new ArgumentNullException("rangeGroupStatusCache");
        _productState = productState ?? throw new ArgumentNullException("productState");
        _sageApplication = sageApplication ?? throw new ArgumentNullException("sageApplication");
    }

    public CompanyDetailDTO MenuSelectedCompany
    {
        get
        {
            // Yields null when the setting holds no CompanyDetailDTO.
            return _productState.Settings["MenuSelectedCompany"] as CompanyDetailDTO;
        }
    }

    public string GetSelectedCompany()
    {
        if (_companyPreloaded)
            return _preloadedCompany;

        string companyName = InternalGetEnteredCompany();

        if (string.IsNullOrWhiteSpace(companyName))
            return MenuSelectedCompany.Name;

        return companyName;
    }

    public string GetCurrentCompanyName()
    {
        return GetSelectedCompany();
    }

    protected virtual string InternalGetEnteredCompany()
    {
        var company = string.Empty;

        if (_companyRange == null)
            _companyRange = _excelMetaDataCache.GetData().FirstOrDefault(x => x.IsCompanyProperty);

        // The cell is read only when the range group status cache reports the company property;
        // otherwise the entered company stays empty and the menu choice is used.
        if (_companyRange != null && _rangeGroupStatusCache.GetData().PropertyExists(_companyRange.PropertyName))
        {
            company = _spreadsheetIOAPI.GetValue(1, _companyRange)?.ToString().TrimEnd();
        }

        // Names are compared exactly and case-sensitively, so an entered "abc" throws when only
        // "ABC" is available.
        if (!string.IsNullOrWhiteSpace(company) && _sageApplication.GetAvailableCompanies().All(x => x.Name != company))
            throw new ExceleratorException("Invalid company entered: " + company, "", "https://help.softwarevendor.example/articles/#!sage-200-excelerator-online-help-publication/select-sage-company");

        return company;
    }

    public void Handle(PreloadCompanyEvent @event)
    {
        if (!@event.CancelCache)
        {
            // The snapshot is taken before the flag is set, so it comes from the live sheet or
            // menu values.
            _preloadedCompany = GetSelectedCompany();
            _companyPreloaded = true;
        }
        else
            _companyPreloaded = false;
    }
}
