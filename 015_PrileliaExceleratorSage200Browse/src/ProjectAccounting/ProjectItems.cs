/*
 * Base for browses of project items that belong to the project code already entered on the current
 * spreadsheet row. Before the list opens, BeforeDisplay reads that code and publishes an error if
 * it is blank. GetSourceData then asks the server for that project's items, filtered by the type
 * given to the constructor and the cost-or-revenue flag. A picked item fills the row's project
 * item cell and its nominal account reference, cost centre and department.
 */
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.UI.BrowseCore;

namespace Prilelia.Excelerator.Sage200.Browses.ProjectAccounting
{
    public abstract class ProjectItems<TDetail> : BrowseServiceBase where TDetail : INominalAnalysisHolder
    {
        /// <summary>
        /// Public, so callers may swap in another way of finding the project code.
        /// </summary>
        public Func<string> GetProjectCode;
        private string PcType;
        /// <summary>
        /// Starts false in the constructor; subclasses may change it before data is fetched.
        /// </summary>
        protected bool AsCostOrRevenue;

        private readonly Expression<Func<TDetail, object>> ProjAccExpression;
        /// <summary>
        /// Holds the code found by the last BeforeDisplay run. GetSourceData reads it, so the fetch
        /// relies on BeforeDisplay having run first.
        /// </summary>
        protected string FoundProjectCode;

        public ProjectItems(IBrowseServiceParams browseServiceBaseParams, string PCType, string settingsFileName,
            Expression<Func<TDetail, object>> projAccExpression) : base(browseServiceBaseParams, settingsFileName)
        {
            // The lambda reads ProjAccExpression only when it runs, so the assignment further down
            // is in place before any call. A null cell value gives a null code.
            GetProjectCode = () => SpreadsheetIOAPI.GetValue(Index, ExUtils.CreateExpression<TDetail, ProjectAccountingDTOBase>(ProjAccExpression, "ProjectCode"))?.ToString();

            BeforeDisplay = _ =>
            {
                FoundProjectCode = GetProjectCode.Invoke();

                if (string.IsNullOrWhiteSpace(FoundProjectCode))
                {
                    EventPublisher.Publish(new BusinessErrorEvent("Please select a project code first."));
                    // Returning false after publishing the error signals that the browse should
                    // not go on without a project code.
                    return false;
                }

                return true;
            };

            PcType = PCType;
            AsCostOrRevenue = false;
            ProjAccExpression = projAccExpression;
        }

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            return Task.Run(InternalGetAvailableFieldsDTO<ProjectItemForBrowse>);
        }

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData => _ =>
        {
            return Task.Run(() => BrowseServicesServer.GetProjectItems(FoundProjectCode, PcType, AsCostOrRevenue).ToList().Select(x => (object)x).ToList());
        };

        protected override List<string> MandatoryFields => new[] { "Code" }.ToList();

        protected override void CopyResult(int lineIndex, object resultSet)
        {
            var result = resultSet as ProjectItemForBrowse;

            var expressionCode = ExUtils.CreateExpression<TDetail, ProjectAccountingDTO>(ProjAccExpression, "ProjectItem");
            SpreadsheetIOAPI.PutValue(lineIndex, expressionCode, result.Code);

            // The nominal fields are reached directly through the row's NominalAccountDTO, which
            // the INominalAnalysisHolder constraint provides, so they need no project expression.
            SpreadsheetIOAPI.PutValue<TDetail>(lineIndex, x => x.NominalAccountDTO.AccountReference, result.NominalSpecficiation.AccountReference);
            SpreadsheetIOAPI.PutValue<TDetail>(lineIndex, x => x.NominalAccountDTO.CostCentre, result.NominalSpecficiation.CostCentre);
            SpreadsheetIOAPI.PutValue<TDetail>(lineIndex, x => x.NominalAccountDTO.Department, result.NominalSpecficiation.Department);
        }
    }
}
