/*
 * Validates one ledger detail line whose line type is Project and turns it into a Sage project
 * analysis item. Project code, cost item, nominal, tax code, transaction analysis, narrative and
 * values are checked in that order, and the first failure records a message and returns false. One
 * coordinator, made by the subclass's CreateProjectAnalysis, is stored on the parent ledger DTO
 * and shared by all its lines. Each valid line adds one item to it and to its own SageObject list.
 */
using System.Collections.Generic;
using Prilelia.API.Types;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Sage.Accounting.Common;
using Sage.Accounting.TaxModule;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.ProjectCosting.Integration;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.Finance.Server.Validation
{
	public abstract class ProjectAnalysisValidator : AnalysisItemBaseValidator
	{
		private readonly IProjectItemSDAO _projectItemSDAO;
		private readonly IProjectCodeSDAO _projectCodeSDAO;
		private readonly ITaxCodesAndTypesSDAO _taxAndTypeCodesSDAO;

		protected abstract PCProjectTradingAnalysisCoordinator CreateProjectAnalysis(TradingNotificationInstrument tradingNotificationInstrument);

		protected ProjectAnalysisValidator(
			INominalAccountSDAO nominalAccountSDAO, 
			IProjectItemSDAO projectItemSDAO, 
			IProjectCodeSDAO projectCodeSDAO, 
			ITaxCodesAndTypesSDAO taxAndTypeCodesSDAO, 
			ICacheManager cacheManager
		)
			: base(nominalAccountSDAO, cacheManager)
		{
			// The two project lookups are checked here by hand and the tax lookup through
			// Ensure.IsNotNull.
			if (projectItemSDAO == null)
			{
				throw new System.ArgumentNullException("projectItemSDAO");
			}
			if (projectCodeSDAO == null)
			{
				throw new System.ArgumentNullException("projectCodeSDAO");
			}
			Ensure.IsNotNull("taxAndTypeCodesSDAO", taxAndTypeCodesSDAO);
			_projectItemSDAO = projectItemSDAO;
			_projectCodeSDAO = projectCodeSDAO;
			_taxAndTypeCodesSDAO = taxAndTypeCodesSDAO;
		}

		protected override bool InternalValidate(LedgerDetailDTO objectToValidate)
		{
			// Lines with no amount or a zero amount are accepted without any project checks.
			if (objectToValidate.Amount == null || objectToValidate.Amount.Value == 0)
			{
				return true;
			}
			// These four values become the message parameters for every message this line raises.
			MessageParameters = new List<string>(new[] { 
				objectToValidate.TaxCode, 
				objectToValidate.TransactionAnalysis, 
				objectToValidate.ProjectAccountingDTO.ProjectCode, 
				objectToValidate.ProjectAccountingDTO.ProjectItem
			});

			if (FindLineType(objectToValidate) != LineType.Project)
			{
				return true;
			}

			// The parent ledger's SageObject must be a TradingNotificationInstrument for this cast
			// to work.
			var tradingNotificationInstrument = (TradingNotificationInstrument)objectToValidate.LedgerDTO.SageObject;
			var result = true;

			if (!PopulateProjectAnalysis(tradingNotificationInstrument, objectToValidate))
			{
				result = false;
			}
			return result;
		}


		protected virtual bool PopulateProjectAnalysis(TradingNotificationInstrument tradingNotificationInstrument, LedgerDetailDTO ledgerDetailDTO)
		{
			if (ledgerDetailDTO.Amount == null || ledgerDetailDTO.Amount.Value == 0)
			{
				return true;
			}

			// A blank project code means the line is not analysed by project, so it passes.
			if (string.IsNullOrWhiteSpace(ledgerDetailDTO.ProjectAccountingDTO.ProjectCode))
			{
				return true;
			}
			var projectItem = _projectCodeSDAO.GetProject(ledgerDetailDTO.ProjectAccountingDTO.ProjectCode);

			if (projectItem == null)
			{
				AddMessage("InvalidProjectCode", ledgerDetailDTO.ProjectAccountingDTO.ProjectCode, (x => x.ProjectAccountingDTO.ProjectCode));
				return false;
			}

			// Once a valid project is given, a cost item becomes required.
			if (string.IsNullOrWhiteSpace(ledgerDetailDTO.ProjectAccountingDTO.ProjectItem))
			{
				AddMessage("ProjectItemRequired", x => x.ProjectAccountingDTO.ProjectItem);
				return false;
			}

			var projectCostItem = _projectItemSDAO.GetProjectItem(ledgerDetailDTO.ProjectAccountingDTO.ProjectCode, ledgerDetailDTO.ProjectAccountingDTO.ProjectItem);

			if (projectCostItem == null)
			{
				AddMessage("InvalidCostItem", ledgerDetailDTO.ProjectAccountingDTO.ProjectItem, (x => x.ProjectAccountingDTO.ProjectItem));
				return false;
			}

			PCProjectTradingAnalysisCoordinator projectAnalysisCoordinator;
			// The first project line of a ledger creates the coordinator and stores it; later
			// lines reuse it, so all their items end up on one coordinator.
			if (ledgerDetailDTO.LedgerDTO.ProjectCoordinator == null)
			{
				projectAnalysisCoordinator = CreateProjectAnalysis(tradingNotificationInstrument);
				ledgerDetailDTO.LedgerDTO.ProjectCoordinator = projectAnalysisCoordinator;
			}
			else
			{
				projectAnalysisCoordinator = (PCProjectTradingAnalysisCoordinator)ledgerDetailDTO.LedgerDTO.ProjectCoordinator;
			}

			// The item is added to the coordinator before any later check. A failure further on
			// still leaves it there, but it is not added to the line's SageObject.
			var projectAnalysisItem = (PCProjectAnalysisItem)projectAnalysisCoordinator.ProjectAnalysisItems.AddNew();

			projectAnalysisItem.Project = (PCProject)projectItem;
			projectAnalysisItem.ProjectCostItem = projectCostItem;

			// Nominal account code specified.
			// If null then this will default to the NomAccount specified in the projectCostItem.
			SetDefaultValueOfNominalAccount(ledgerDetailDTO);
			if (!string.IsNullOrWhiteSpace(ledgerDetailDTO.NominalAccountDTO.AccountReference))
			{
				var dto = ledgerDetailDTO.NominalAccountDTO;
				var usesDefaultNominal = false;
				// All three parts must match the cost item's default expense code, with null
				// treated as empty. For example, reference 5000 with cost centre and department
				// both blank matches a default of 5000 with no cost centre or department.
				if ((dto.AccountReference ?? "") == (projectCostItem.DefaultExpenseNominalCode.Reference ?? ""))
				{
					if ((dto.CostCentre ?? "") == (projectCostItem.DefaultExpenseNominalCode.CostCentre ?? ""))
					{
						if ((dto.Department ?? "") == (projectCostItem.DefaultExpenseNominalCode.Department ?? ""))
						{
							// Everything matches so just assign the project cost item default expense nominal code
							projectAnalysisItem.NominalSpecification = projectCostItem.DefaultExpenseNominalCode;
							usesDefaultNominal = true;
						}
					}
				}
				if (!usesDefaultNominal)
				{
					// Something is different so we have to go through our normal processes.
					// It could be the Analysis code!
					var nominalSpecification = SetNominalSpecification(ledgerDetailDTO);
					if (nominalSpecification == null)
					{
						AddMessage("InvalidNominalCode", ledgerDetailDTO.NominalAccountDTO.NominalCode, (x => x.NominalAccountDTO.NominalCode));
						return false;
					}
					projectAnalysisItem.NominalSpecification = nominalSpecification;
				}
			}

			// Tax code specified.
			// Sage will default this to the one specified on the ProjectCostItem.
			if (!string.IsNullOrWhiteSpace(ledgerDetailDTO.TaxCode))
			{
				// A lookup is made only when the given code differs by name from the code the new
				// item already holds.
				if ((ledgerDetailDTO.TaxCode ?? "") != (projectAnalysisItem.TaxCode.Name ?? ""))
				{
					var taxCode = _taxAndTypeCodesSDAO.GetTaxCode(ledgerDetailDTO.TaxCode);
					if (taxCode == null)
					{
						AddMessage("InvalidTaxCode");
						return false;
					}
					projectAnalysisItem.TaxCode = taxCode;
				}
			}

			// Any transaction analysis value is written to the shared coordinator, so a later line
			// overwrites the heading set by an earlier one.
			if (!PopulateTransactionAnalysis(projectAnalysisCoordinator, ledgerDetailDTO))
			{
				return false;
			}

			if (!PopulateNarrative(ledgerDetailDTO, tradingNotificationInstrument, projectAnalysisItem, projectItem, projectCostItem))
			{
				return false;
			}

			if (!PopulateProjectAnalysisValues(ledgerDetailDTO, projectAnalysisItem))
			{
				return false;
			}

			// SageObject collects this line's analysis items. If it is already set, it must be a
			// List<object>, or the cast throws.
			if (ledgerDetailDTO.SageObject == null)
			{
				ledgerDetailDTO.SageObject = new List<object>();
			}
			((List<object>)ledgerDetailDTO.SageObject).Add(projectAnalysisItem);
			return true;
		}


		protected virtual bool PopulateNarrative(
			LedgerDetailDTO ledgerDetailDto,
			TradingNotificationInstrument tradingNotificationInstrument,
			PCProjectAnalysisItem projectAnalysisItem,
			PCProjectItem projectItem,
			PCProjectCostItem projectCostItem
		)
		{
			if (string.IsNullOrEmpty(ledgerDetailDto.Narrative))
			{
				// The default narrative joins four parts with " / ". For example, prefix PI,
				// trader ABC01, project P100 and cost item LAB give "PI / ABC01 / P100 / LAB".
				projectAnalysisItem.Narrative = $"{NarrativePrefix} / {tradingNotificationInstrument.Trader.Reference} / {projectItem.Code} / {projectCostItem.Code}";
			}
			else
			{
				projectAnalysisItem.Narrative = ledgerDetailDto.Narrative;
			}
			return true;
		}

		protected virtual bool PopulateProjectAnalysisValues(LedgerDetailDTO ledgerDetailDto, PCProjectAnalysisItem projectAnalysisItem)
		{
			// A zero or missing unit cost leaves the item's UnitCost unchanged.
			if (ledgerDetailDto.ProjectAccountingDTO.UnitCost != null)
			{
				if (ledgerDetailDto.ProjectAccountingDTO.UnitCost != 0)
				{
					projectAnalysisItem.UnitCost = ledgerDetailDto.ProjectAccountingDTO.UnitCost.Value;
				}
			}
			// GoodsValue takes the line amount, which the callers above have already checked is
			// non-zero.
			if (ledgerDetailDto.Amount != null)
			{
				projectAnalysisItem.GoodsValue = ledgerDetailDto.Amount.Value;
			}
			return true;
		}

		protected bool PopulateTransactionAnalysis(PCProjectTradingAnalysisCoordinator projectAnalysisCoordinator, LedgerDetailDTO ledgerDetailDTO)
		{
			if (string.IsNullOrEmpty(ledgerDetailDTO.TransactionAnalysis))
			{
				return true;
			}
			// Whether a heading is allowed depends on AllowAdditionalTransAnalysis. When it is
			// refused, the line fails with TransactionAnalysisCodeNotAllowed.
			if (AllowAdditionalTransAnalysis())
			{
				projectAnalysisCoordinator.TransactionAnalysisHeading = ledgerDetailDTO.TransactionAnalysis;
				return true;
			}
			AddMessage("TransactionAnalysisCodeNotAllowed");
			return false;
		}
	}
}
