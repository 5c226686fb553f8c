using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Browses.ProjectAccounting;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.CashBook;

namespace Prilelia.Excelerator.Sage200.CBReceipts.Browses
{
    /// <summary>
    /// The bank of a cash book entry: its code, description, sort code and account number are
    /// written to the entry's row.
    /// </summary>
    public class Banks<THeader> : Sage200.Browses.SL.Banks where THeader : CBCommonDTO
    {
        protected readonly IBrowseServicesServer BrowseServicesServer;

        public Banks(IBrowseServiceParams browseServiceParams) : base(browseServiceParams)
        {
            BrowseServicesServer = browseServiceParams.BrowseServicesServer ?? throw new ArgumentNullException("BrowseServicesServer");
        }

        protected override void CopyResults(int useIndex, BankDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue(useIndex, (Expression<Func<THeader, object>>)(x => x.BankReference), resultSet.Id);
            SpreadsheetIOAPI.PutValue(useIndex, (Expression<Func<THeader, object>>)(x => x.AccountDescription), resultSet.Description);
            SpreadsheetIOAPI.PutValue(useIndex, (Expression<Func<THeader, object>>)(x => x.SortCode), resultSet.SortCode);
            SpreadsheetIOAPI.PutValue(useIndex, (Expression<Func<THeader, object>>)(x => x.AccountNumber), resultSet.AccountNumber);
        }

        protected override IList<BankDTO> GetData() => BrowseServicesServer.GetBanks();
    }

    /// <summary>
    /// The banks given (those on the sheet), all of which can be picked; nothing is written back.
    /// </summary>
    public class BanksForPrint<THeader> : Banks<THeader> where THeader : CBCommonDTO
    {
        private readonly List<string> _banks;

        public BanksForPrint(List<string> selItems, IBrowseServiceParams browseServiceParams) : base(browseServiceParams)
        {
            _banks = selItems;
            UseMultiSelection = true;
        }

        protected override IList<BankDTO> GetData() => base.GetData().Where(b => _banks.Contains(b.Id)).ToList();

        protected override void InternalCopyResults()
        {
        }
    }

    /// <summary>
    /// The banks to print the cash book report for: those given (the banks on the sheet), any
    /// number of which can be picked.
    /// </summary>
    public class BanksBrowseNew : BrowseServiceBase
    {
        public delegate BanksBrowseNew Factory(List<string> banks);

        private readonly List<string> _banks;

        public BanksBrowseNew(List<string> banks, IBrowseServiceParams browseServiceParams) : base(browseServiceParams, "CBBanksForPrint")
        {
            _banks = banks;
        }

        protected override bool DefaultMultiSelection => true;

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs) =>
            Task.Run(InternalGetAvailableFieldsDTO<BankDTO>);

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData => _ =>
            Task.Run(() => BrowseServicesServer.GetBanks().Where(b => _banks.Contains(b.Id)).Select(x => (object)x).ToList());

        protected override List<string> MandatoryFields => new List<string> { nameof(BankDTO.Id) };

        protected override void CopyResult(int lineIndex, object resultSet)
        {
        }
    }

    /// <summary>
    /// The project code of a cash book line: its code and title go into the line's project
    /// accounting ranges.
    /// </summary>
    public class ProjectCodes<TDetail> : ProjectCodesBrowseBase<TDetail> where TDetail : CBReceiptDetailDTO
    {
        public ProjectCodes(IBrowseServiceParams browseServiceParams, string settingsFileName)
            : base(browseServiceParams, settingsFileName, x => x.ProjectAccountingDTO)
        {
        }
    }

    public class Departments : Sage200.Browses.NL.Departments
    {
        public Departments(INLBrowseServices nlBrowseServices, IBrowseServiceBaseParams browseServiceBaseParams, string settingsFileName)
            : base(nlBrowseServices, browseServiceBaseParams, settingsFileName)
        {
        }
    }

    public class TransactionAnalysises : ServiceCodeAndNameBrowse
    {
        public TransactionAnalysises(INLBrowseServices nlBrowseServices, IBrowseServiceBaseParams browseServiceBaseParams, string settingsFileName)
            : base(nlBrowseServices.GetNominalTransactionAnalyses, browseServiceBaseParams, settingsFileName)
        {
        }

        protected override string FormCaption => "Transaction Analysis";
    }

    /// <summary>
    /// Whether the project items of an entry are costs or revenue.
    /// </summary>
    public class ReceiptPaymentTypes : ServiceCodeAndNameBrowse
    {
        public ReceiptPaymentTypes(ICBReceiptsAPI cbReceiptsAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(cbReceiptsAPI.GetCostRevenueTypes, browseExceleratorBaseParams, "CBReceiptPaymentTypes")
        {
        }

        protected override string FormCaption => "Cost or Revenue";
    }

    /// <summary>
    /// Whether an entry is outside the scope of tax (Y) or not (N).
    /// </summary>
    public class VatableBrowse : YesNoBrowse
    {
        public VatableBrowse(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        protected override string BrowseCaption => "Non-vatable?";
    }

    public class CashBookDocumentLayoutBrowse : DocumentLayoutBaseBrowse
    {
        public CashBookDocumentLayoutBrowse(IBrowseServiceParams browseServiceParams)
            : base(browseServiceParams, DocumentTypeEnum.CashBook, "Cash Book")
        {
        }

        protected override string FormCaption => "Cash Book Layouts";
    }
}

namespace Prilelia.Excelerator.Sage200.Browses.CashBook
{
    /// <summary>
    /// The project item of a cash book line (a nominal ledger posting); the item also sets the
    /// line's nominal account, cost centre and department. THeader ties the registration to the
    /// entry type.
    /// </summary>
    public class ProjectItems<TDetail, THeader> : ProjectItems<TDetail> where TDetail : CBReceiptDetailDTO where THeader : CBCommonDTO
    {
        public ProjectItems(IBrowseServiceParams browseServiceParams)
            : base(browseServiceParams, "NL", "CBProjectItems", x => x.ProjectAccountingDTO)
        {
        }
    }
}
