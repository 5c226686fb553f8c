/*
 * Base for project code browses that load all project codes from the server and write the chosen
 * one into a spreadsheet row. The constructor expression points from a detail row to its project
 * accounting part, and CopyResult extends it to ProjectCode and ProjectCodeTitle to find the
 * target cells. Field metadata comes from the ProjectCodeForBrowse type.
 */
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

namespace Prilelia.Excelerator.Sage200.Browses.ProjectAccounting
{
    public abstract class ProjectCodesBrowseBase<TDetail> : BrowseServiceBase where TDetail : BusinessDTO
    {
        protected readonly Expression<Func<TDetail, object>> _projAccExpression;

        public ProjectCodesBrowseBase(IBrowseServiceParams browseServiceParams, string settingsFileName, Expression<Func<TDetail, object>> projAccExpression)
            : base(browseServiceParams, settingsFileName)
        {
            // Every CopyResult call needs this expression, so a null one is rejected when the
            // browse is built.
            _projAccExpression = projAccExpression ?? throw new ArgumentNullException(nameof(projAccExpression));
        }

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            return Task.Run(InternalGetAvailableFieldsDTO<ProjectCodeForBrowse>);
        }

        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData => _ =>
        {
            // Each result is boxed to object to fit the List<object> that the data delegate must
            // return.
            return Task.Run(() => BrowseServicesServer.GetProjectCodes().ToList().Select(x => (object)x).ToList());
        };

        protected override List<string> MandatoryFields => new[] { "Code" }.ToList();

        protected override void CopyResult(int lineIndex, object resultSet)
        {
            // The Code and Title of the picked project go into row lineIndex as two separate
            // cells.
            var resultSetInner = resultSet as ProjectCodeForBrowse;

            var expressionCode = ExUtils.CreateExpression<TDetail, ProjectAccountingDTOBase>(_projAccExpression, "ProjectCode");
            SpreadsheetIOAPI.PutValue(lineIndex, expressionCode, resultSetInner.Code);

            var expressionTitle = ExUtils.CreateExpression<TDetail, ProjectAccountingDTOBase>(_projAccExpression, "ProjectCodeTitle");
            SpreadsheetIOAPI.PutValue(lineIndex, expressionTitle, resultSetInner.Title);
        }
    }
}
