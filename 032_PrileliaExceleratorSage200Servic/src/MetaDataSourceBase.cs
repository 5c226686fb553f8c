using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;

/// <summary>
/// Base for metadata sources; both dependencies are checked once here so subclasses can use them
/// without null checks.
/// </summary>
public abstract class MetaDataSourceBase : IExcelMetaDataSource

{
    /// <summary>
    /// <see cref="Func{T, TResult}.Invoke"/> that returns the current version number.      /// </summary>
    protected readonly Func<int> _versionFunc;

    /// <summary>
    /// The configuration options service.
    /// </summary>
    protected readonly IOptionsConfigurationService OptionsConfigurationService;

    public abstract ExcelBasicMetaData GetMetaData();

    /// <summary>
    /// Initializes a new instance of the <see cref="MetaDataSourceBase"/> class.        /// </summary>        /// <param name="optionsConfigurationService">The options configuration service.</param>        /// <param name="versionFunc">The version <see cref="Func{T, TResult}.Invoke"/>.</param>
    protected MetaDataSourceBase(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
    {
        // Fails at construction rather than on first use, so a missing version delegate or options
        // service never reaches GetMetaData.
        _versionFunc = versionFunc ?? throw new ArgumentNullException(nameof(versionFunc));
        OptionsConfigurationService = optionsConfigurationService ?? throw new ArgumentNullException(nameof(optionsConfigurationService));
    }
}
