/*
 * Adapts the transaction excelerator base to stock transfers. It takes the base's business API as
 * the stock-transfer API, supplies the help links and program name, and defines how saved or
 * ignored transfers appear in the results list. Print hands off to the base's print routine.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.StockTransfers;

public class Excelerator : S200TransactionsExceleratorBase
{
    #region Fields
    private readonly IStockTransfersAPI _stockTransfersApi;
    #endregion Fields

    #region Constructors
    public Excelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate) : base(serviceAggregate)
    {
        // The cast throws InvalidCastException if the base's BusinessAPI does not implement
        // IStockTransfersAPI.
        _stockTransfersApi = (IStockTransfersAPI)BusinessAPI;
 
    }
    #endregion Constructors
    #region Properties
    protected override string HelpFileName =>
        "https://help.example";

    protected override string SaveHelpPage =>
        "https://help.example/articles/#!sage-200-excelerator-online-help-publication/save-stock-transfer";

    protected override string ProgramName =>
        "Sage200 Stock Transfers Excelerator";
    #endregion Properties

    #region Public Methods
  
    protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
    {
    }
    
    public void Print() => InternalPrintItems();
    #endregion Public Methods
    #region Protected Methods

    protected override ResultsEvent CreateResultsListViewModelHelper(IMainBusinessObject result, bool isSaved)
    {
        // Each result row holds Reference, Code and Name, in the same order as the headers. An
        // ignored transfer shows "Ignored(not saved)" instead of its reference. For example, an
        // ignored row for code ABC shows ["Ignored(not saved)", "ABC", its item name].
        return CreateResultsListViewModelHelper<StockTransferDTO>(
            result,
            dto => new List<string>
            {
                (dto.IsIgnored) ? "Ignored(not saved)" : dto.Reference,
                dto.StockCode,
                dto.StockItemName,
            },
            new List<string> { "Reference", "Code", "Name" },
            "Stock",
            isSaved
        );
    }
    #endregion Protected Methods
}
