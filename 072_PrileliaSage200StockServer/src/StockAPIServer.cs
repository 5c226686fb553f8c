/*
 * Serves Sage 200 stock items through the generic master-data server base. It supplies
 * stock-specific save, clean-up, delete, licence, print-criteria and data lookup, and forwards
 * browse and option-list queries to the injected data-access objects. SaveSingleItemWithHandle
 * wraps the base save and turns its failures into messages that name the stock code.
 * SaveSingleItem persists the Sage objects the DTO already carries, and CleanSingleItem disposes
 * them and clears their references. Delete checks every code first and only then deletes the
 * accepted items, each in its own transaction. The masterDAO given to the constructor must be a
 * StockServerDAO, because it is also kept under that type.
 */
using Autofac;
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Master;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Types.Interfaces;
using Sage.Accounting;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Exceptions.Commercials;
using Sage.Accounting.Reporting;
using Sage.Accounting.Stock;
using Sage.Common.Collections.Generic;
using Sage.Common.DataAccess;
using Sage.Manufacturing.BusinessObjects.Stock;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;

namespace Prilelia.Sage200.Stock.Server
{
	[DataContract]
	public class StockAPIServer : MasterServerAPI<StockBaseDto, StockDto>, IStockAPI
	{
		private readonly IStockSDAO _stockSDAO;
		private readonly ISupplierDAO _supplierDAO;
		private readonly ICategoryDAO _categoryDAO;
		private readonly ICacheManager _cacheManager;
		private readonly StockServerDAO _stockServerDAO;
		private readonly INominalAccountSDAO _nominalAccountSDAO;

		public StockAPIServer(IAPIServiceAggregate apiServiceAggregate,
			MasterDAO<StockDto> masterDAO,
			IStockSDAO stockSDAO,
			ISupplierDAO supplierDAO,
			ICategoryDAO categoryDAO,
			DTOValidatorGroup stockValidatorGroup,
			ICacheManager cacheManager,
			INominalAccountSDAO nominalAccountSDAO,
			IPrintingService printingService)
			: base(apiServiceAggregate, masterDAO, stockValidatorGroup, printingService)
		{
			// Each collaborator is checked on entry, so a missing one fails at construction rather
			// than on first use. masterDAO is not checked here and goes straight to the base
			// constructor.
			_stockSDAO = stockSDAO ?? throw new ArgumentNullException("stockSDAO");
			_supplierDAO = supplierDAO ?? throw new ArgumentNullException("supplierDAO");
			_categoryDAO = categoryDAO ?? throw new ArgumentNullException("categoryDAO");
			_cacheManager = cacheManager ?? throw new ArgumentNullException("cacheManager");

			// This is the same object as masterDAO, kept under its concrete type for the
			// stock-only queries. Passing any other MasterDAO<StockDto> throws
			// InvalidCastException here.
			_stockServerDAO = (StockServerDAO)masterDAO;
			_nominalAccountSDAO = nominalAccountSDAO ?? throw new ArgumentNullException("nominalAccountSDAO");
		}

		protected override ModuleTypeEnum CurrentModule
		{
			get
			{
				// This module value is passed to the delete start and end events raised in Delete.
				return ModuleTypeEnum.Stocks;
			}
		}

		protected override LicenceService LicenceServiceFactory()
		{
			return base.InternalLicenceServiceFactory<StockExLicence, StockLicence>();
		}

		protected override string PrintCriteriaName
		{
			get
			{
				return "Key_StockItems_ItemID";
			}
		}

		public List<StockDto> GetLastUpdatedProducts(DateTime lastSyncTime)
		{
			// Both sync queries pass the caller's last sync time on and leave the change detection
			// to StockServerDAO.
			return _stockServerDAO.GetLastUpdatedProducts(lastSyncTime);
		}

		public List<StockLevelDTO> GetLastUpdatedStock(DateTime lastSyncTime)
		{
			return _stockServerDAO.GetLastUpdatedStock(lastSyncTime);
		}

		protected override void SaveSingleItem(StockBaseDto stockBaseDto, StockDto stockDTO)
		{
			// The DTO must already carry the loaded StockItem. This method adds, updates and
			// deletes the attached Sage objects in a fixed order: locations and bins,
			// manufacturing warehouses, the unit, the stock item, post-save levels and bins, the
			// manufacturing record, and finally removed locations.
			StockItem stockItem = (StockItem)stockDTO.SageObject;

			if (stockDTO.Locations != null)
			{
				foreach (LocationStockDto locationStockDTO in stockDTO.Locations)
				{
					// A new location gets its WarehouseItem created through the stock item, and
					// the result is stored back on the DTO. The duplicate-bin check and the
					// post-save level step below then work on that same object. An existing
					// location is updated only when it is dirty.
					if (locationStockDTO.IsNew)
					{
						locationStockDTO.SageWarehouseItem = stockItem.AddWarehouse((Warehouse)locationStockDTO.SageWarehouse);
					}
					else if (locationStockDTO.IsDirty)
					{
						((WarehouseItem)locationStockDTO.SageWarehouseItem).Update();
					}

					if (locationStockDTO.BinItems != null)
					{
						foreach (BinDTO binItem in locationStockDTO.BinItems)
						{
							// Bins with a blank name are skipped entirely, whether they are new or
							// dirty.
							if (!string.IsNullOrWhiteSpace(binItem.Bin))
							{
								// Add new bin
								if (binItem.IsNew)
								{
									// Duplicate check looks only at this location's own bins; a
									// null bin name matches an empty one.
									if (!(locationStockDTO.SageWarehouseItem is WarehouseItem locationWarehouseItem && locationWarehouseItem.Bins.Cast<BinItem>().Where(bi => (bi.BinName ?? "") == (binItem.Bin ?? "")).Any()))
									{
										// A new bin must carry an AllocationPriority, since .Value
										// throws InvalidOperationException when it is null. The
										// bin is added through the stock item for the location's
										// warehouse, not through the WarehouseItem.
										stockItem.AddLocation(binItem.Bin, (Warehouse)locationStockDTO.SageWarehouse, binItem.AllocationPriority.Value);
									}
								}
								// Update bin
								else if (binItem.IsDirty)
								{
									// An edited bin is saved and its Sage object is disposed at
									// once.
									BinItem bin = (BinItem)binItem.SageBinItem;
									bin.Update();
									bin.Dispose();
								}
							}
						}
					}
				}
			}

			// ManufacturingDTO must be non-null here. Its warehouse records are saved and disposed
			// before the stock item itself is updated.
			if (stockDTO.ManufacturingDTO.SageWarhouses != null && stockDTO.ManufacturingDTO.SageWarhouses.Count > 0)
			{
				foreach (MseWarehouseItem dtoWareHouseItem in stockDTO.ManufacturingDTO.SageWarhouses)
				{
					dtoWareHouseItem.Update();
					dtoWareHouseItem.Dispose();
				}
			}

			// Update units object if the unit was editable.
			if (stockDTO.UOMSageObject != null)
			{
				((Sage.Accounting.Stock.Unit)stockDTO.UOMSageObject).Update();
			}

			// Save stock changes.
			stockItem.Update((UpdateFlags)4);

			// Trigger raising stock event AFTER stock has been updated
			if (stockDTO.Locations != null)
			{
				foreach (LocationStockDto locationStockDTO in stockDTO.Locations)
				{
					if (!string.IsNullOrWhiteSpace(locationStockDTO.Warehouse))
					{
						WarehouseItem warehouse = locationStockDTO.SageWarehouseItem as WarehouseItem;
						if (warehouse != null)
						{
							// Reorder, maximum and minimum levels are written only for locations
							// added in this save, after the stock update. A missing DTO level
							// becomes 0.
							if (locationStockDTO.IsNew)
							{
								// Add Locations level info
								warehouse.ReorderLevel = (decimal)locationStockDTO.ReorderLevel.GetValueOrDefault();
								warehouse.MaximumLevel = (decimal)locationStockDTO.MaximumLevel.GetValueOrDefault();
								warehouse.MinimumLevel = (decimal)locationStockDTO.MinimumLevel.GetValueOrDefault();

								// Save Locations level info.
								((WarehouseItem)locationStockDTO.SageWarehouseItem).Update();
							}

							if (locationStockDTO.BinItems != null)
							{
								// After a new location or any new bin, the default-named bin is
								// reconciled. If it is the warehouse's only bin, it is copied into
								// the DTO's BinItems; otherwise it is queued for deletion. For
								// example, bins [default, A1] give a count of 2, so the default
								// bin is deleted. Bins [default] alone give a count of 1, so the
								// DTO gains a BinDTO for it with its allocation priority.
								if (locationStockDTO.IsNew || locationStockDTO.BinItems.Any(x => x.IsNew))
								{
									for (var i = 0; i <= warehouse.Bins.Count - 1; i++)
									{
										if ((warehouse.Bins[i].BinName ?? "") == (BinDTO.DefaultBinName ?? ""))
										{
											if (warehouse.Bins.Count == 1)
											{
												locationStockDTO.BinItems.Add(new BinDTO
												{
													Bin = warehouse.Bins[i].BinName,
													AllocationPriority = (int)warehouse.Bins[i].AllocationPriority
												});
											}
											else
											{
												locationStockDTO.BinsToDelete.Add(warehouse.Bins[i]);
											}
										}
									}
								}
							}
							// Queued bins are deleted for every location that has a warehouse
							// item, including ones whose BinItems is null, so BinsToDelete must
							// not be null.
							foreach (BinItem binToDelete in locationStockDTO.BinsToDelete)
							{
								binToDelete.Delete();
								binToDelete.Dispose();
							}
						}
					}
				}
			}

			// Update warehouse database key
			if (stockDTO.ManufacturingDTO.SageObject != null)
			{
				// The manufacturing record is updated only after the stock save. Its default
				// works-order warehouse takes the database key of a WarehouseItem that may have
				// been created just above.
				Sage.Manufacturing.BusinessObjects.Stock.MseStockItem stockItemBO = (Sage.Manufacturing.BusinessObjects.Stock.MseStockItem)stockDTO.ManufacturingDTO.SageObject;

				if (stockDTO.ManufacturingDTO.DefaultSageWarehouse != null)
				{
					MseWarehouseItem defaultWarehouseItem = (MseWarehouseItem)stockDTO.ManufacturingDTO.DefaultSageWarehouse;
					foreach (WarehouseItem warehouse in stockItem.Warehouses)
					{
						// Warehouses are matched by name, with null treated as empty. The first
						// match sets the key, the default reference and the flag, then stops. If
						// none matches, the record is still saved without a new default.
						if ((warehouse.Warehouse.Name ?? "") == (stockDTO.ManufacturingDTO.DefaultWarehouse ?? ""))
						{
							defaultWarehouseItem.WarehouseItemDbKey = warehouse.PrimaryKey.GetDbKey();
							stockItemBO.DefaultWorksOrderWarehouseItem = defaultWarehouseItem;
							defaultWarehouseItem.IsDefaultWorksOrderWarehouse = true;
							break;
						}
					}
				}
				stockItemBO.Update();
				stockItemBO.Dispose();
			}

			// Whole locations removed by the user are deleted last, after bins and the
			// manufacturing record are saved, so LocationsToDelete must not be null.
			foreach (WarehouseItem locationStockToDelete in stockDTO.LocationsToDelete)
			{
				locationStockToDelete.Delete();
				locationStockToDelete.Dispose();
			}
		}

		protected override void CleanSingleItem(MasterDTO dto, bool disposeLock)
		{
			// Releases every Sage object the save path attached to the DTO: each location's bins,
			// warehouse and warehouse item, the selling prices, the manufacturing objects, the
			// unit, and lastly the stock item with its child collections. Each reference is set to
			// null after disposal, so a later pass finds nothing left to dispose.
			StockDto stockDto = (StockDto)dto;

			if (stockDto.Locations != null)
			{
				foreach (LocationStockDto location in stockDto.Locations)
				{
					if (location.BinItems != null)
					{
						foreach (BinDTO binItem in location.BinItems)
						{
							if (binItem.SageBinItem != null)
							{
								((IDisposable)binItem.SageBinItem).Dispose();
								binItem.SageBinItem = null;
							}
						}
					}

					if (location.SageWarehouse != null)
					{
						((IDisposable)location.SageWarehouse).Dispose();
						location.SageWarehouse = null;
					}

					if (location.SageWarehouseItem != null)
					{
						((IDisposable)location.SageWarehouseItem).Dispose();
						location.SageWarehouseItem = null;
					}
				}
			}

			foreach (SellingPriceDTO sellingPrice in stockDto.SellingPrice)
			{
				if (sellingPrice.SageObject != null)
				{
					((IDisposable)sellingPrice.SageObject).Dispose();
					sellingPrice.SageObject = null;
				}
			}

			// Manufacturing objects are released only when Bill of Materials or Manufacturing is
			// enabled; otherwise they stay attached to the DTO.
			if (this.CheckManufacturingStatus())
			{
				if (stockDto.ManufacturingDTO != null)
				{
					if (stockDto.ManufacturingDTO.SageWarhouses != null)
					{
						var manufacturingWarehouses = stockDto.ManufacturingDTO.SageWarhouses;
						foreach (MseWarehouseItem manufacturingWarehouse in manufacturingWarehouses)
						{
							manufacturingWarehouse.Dispose();
						}
						stockDto.ManufacturingDTO.SageWarhouses.Clear();
					}

					if (stockDto.ManufacturingDTO.SageObject != null)
					{
						MseStockItem manufacturingStockItem = (MseStockItem)stockDto.ManufacturingDTO.SageObject;
						var manufacturingFieldCollection = manufacturingStockItem.Fields;
						foreach (Field field in manufacturingFieldCollection)
						{
							// Field values are cleared before disposal, both for the manufacturing
							// item here and for the stock item below.
							field.Value = null;
						}
						manufacturingStockItem.Dispose();
						stockDto.ManufacturingDTO.SageObject = null;
					}
				}
			}

			if (stockDto.UOMSageObject != null)
			{
				// The unit object is only dropped here, not disposed.
				stockDto.UOMSageObject = null;
			}

			if (((StockDto)dto).SageObject != null)
			{
				StockItem stockItem = (StockItem)((StockDto)dto).SageObject;

				stockItem.Suppliers.Dispose();
				stockItem.AnalysisCodeMappings.Dispose();
				stockItem.Locations.Dispose();
				stockItem.MemoNotes.Dispose();
				var nominalCodeCollection = ((StockItem)((StockDto)dto).SageObject).NominalCodes;
				foreach (StockItemNominalCode stockItemNominalCode in nominalCodeCollection)
				{
					stockItemNominalCode.Dispose();
				}
				((StockItem)((StockDto)dto).SageObject).NominalCodes.Clear();
				((StockItem)((StockDto)dto).SageObject).NominalCodes.Dispose();
				((StockItem)((StockDto)dto).SageObject).PCAnalysisFieldValues.Dispose();
				((StockItem)((StockDto)dto).SageObject).POPStandardItemLinkArchs.Dispose();
				((StockItem)((StockDto)dto).SageObject).POPStandardItemLinks.Dispose();
				(((StockItem)((StockDto)dto).SageObject).ProductGroup).Dispose();
				((StockItem)((StockDto)dto).SageObject).SOPPreReceiptAllocs.Dispose();
				((StockItem)((StockDto)dto).SageObject).StockItemAverageCostHistories.Dispose();
				stockItem.Warehouses.Dispose();
				foreach (Field field in ((Sage.ObjectStore.MetaDataObject)stockItem).Fields)
				{
					field.Value = null;
				}
				// The base clean-up, which receives disposeLock, runs only when the DTO holds a
				// stock item. A DTO without one skips it.
				base.CleanSingleItem(dto, disposeLock);
			}
		}

		/// <summary>
		/// True when the Bill of Materials or Manufacturing module is enabled: only then does the
		/// DTO hold manufacturing objects.
		/// </summary>
		protected virtual bool CheckManufacturingStatus()
		{
			return Sage.Accounting.Application.IsModuleEnabled(Sage.Accounting.LedgerNumberEnum.BillOfMaterials) ||
				Sage.Accounting.Application.IsModuleEnabled(Sage.Accounting.LedgerNumberEnum.Manufacturing);
		}

		protected override bool SaveSingleItemWithHandle(StockBaseDto baseDTO, StockDto stockDto)
		{
			try
			{
				// Catch order matters. The two specific Sage exceptions come before
				// SageAccountingException, and that comes before System.Exception, so each failure
				// gets its own message.
				return base.SaveSingleItemWithHandle(baseDTO, stockDto);
			}
			catch (MultipleObjectUpdateException dcex)
			{
				StringBuilder errorMessages = new StringBuilder();
				// The text is prefixed with the stock code. It uses the first listed inner
				// exception's own inner message when the list is non-empty, and the outer message
				// otherwise.
				errorMessages.AppendLine("Error updating stock item: " + stockDto.Code + "\r\n" + (dcex.InnerExceptions.Count > 0 ? dcex.InnerExceptions[0].InnerException.Message : dcex.Message));
				throw new Exception(errorMessages.ToString());
			}
			catch (Ex20814Exception)
			{
				throw new Exception("This item has allocations against it or there are items on order. You cannot make it inactive.");
			}
			catch (SageAccountingException ex)
			{
				throw new Exception("Error updated stock is: " + stockDto.Code + "\r\n" + ex.Message, ex); ;
			}
			catch (System.Exception ex)
			{
				// A non-blank code is added to the message. With a blank code, the original
				// exception is rethrown unchanged and keeps its stack trace.
				if (!string.IsNullOrWhiteSpace(stockDto.Code))
				{
					throw new Exception("Error updated stock is: " + stockDto.Code + "\r\n" + ex.Message);
				}
				else
				{
					throw;
				}
			}
		}

		public override ResultList Delete(List<string> codes)
		{
			ResultList results = new ResultList();

			// Check access rights to delete
			if (!ModuleAccessCheck.CanDelete())
				throw new Sage200AccessException("You cannot delete stock item.");

			Dictionary<string, StockItem> stocksToDelete = new Dictionary<string, StockItem>();

			// Check for in-use/used by etc.
			foreach (string code in codes)
			{
				// Every code is looked up and vetted before anything is deleted. An unknown code
				// throws at once, so no item in the batch is deleted.
				StockItem stockItemToDelete = (StockItem)_stockServerDAO.GetSageObjectForCode(code);

				if (stockItemToDelete == null)
				{
					throw new Exception("Invalid stock code : " + code);
				}

				if (stockItemToDelete.IsDeletable)
				{
					// raise event delete start
					if(!this.RaiseDeleteStartEvent(this.CurrentModule, stockItemToDelete)) { return null; }

					stocksToDelete.Add(code, stockItemToDelete);
					// The success result is recorded here, before the deletion below actually
					// runs.
					results.Add(new ResultDTO
					{
						IsDelete = true,
						Reference = code,
						Name = "Stock Item deleted."
					});
				}
				else if (Sage.Accounting.Application.IsModuleEnabled(Sage.Accounting.LedgerNumberEnum.BillOfMaterials) ||
						Sage.Accounting.Application.IsModuleEnabled(Sage.Accounting.LedgerNumberEnum.Manufacturing))
				{
					// A non-deletable item gets a message that depends on whether Bill of
					// Materials or Manufacturing is enabled, and the loop moves on to the next
					// code.
					results.Add(new ResultDTO
					{
						Reference = code,
						Name = "The item cannot be deleted while there is allocated stock or build operations within the Bill of Materials module."
					});
				}
				else
				{
					results.Add(new ResultDTO
					{
						Reference = code,
						Name = "This item cannot be deleted while there is: a quantity in stock, allocated stock, a quantity on order or un-posted standard cost variances."
					});
				}
			}

			// Delete.
			foreach (KeyValuePair<string, StockItem> stockToDelete in stocksToDelete)
			{
				// Each accepted item is deleted and its end event is raised inside its own
				// transaction, committed per item.
				using (PersistentObjectTransaction transaction = new PersistentObjectTransaction())
				{
					stockToDelete.Value.Delete();
					// raise event delete end
					this.RaiseDeleteEndEvent(this.CurrentModule, stockToDelete.Value);

					transaction.Commit();
				}
			}

			return results;
		}

		public List<CodeAndNameDTO> GetProductCodes()
		{
			return _stockSDAO.GetProductGroups();
		}

		public List<StockDto> GetStockItem(MasterDataServiceArgs browseGetDataArgs)
		{
			// Either enquire or amend rights allow the download.
			if (!ModuleAccessCheck.CanEnquire() && !ModuleAccessCheck.CanAmend())
			{
				throw new Sage200AccessException("You cannot download stock item details.");
			}

			// The caller's download options are replaced, so only the Locations group is loaded.
			browseGetDataArgs.DownloadOptions = new StockDownloadOptions()
			{
				Groups = new List<string> { "Locations" }
			};

			return Downloads(browseGetDataArgs).ToList();
		}

		public void DownloadProgressHandler(int numberRead, string code)
		{
			// One progress message is published per call, showing the code being read and the
			// count as given.
			EventPublisher.Publish(new ShowProgressEvent($"Reading {code}. {numberRead} records read"));
		}

		public List<Prilelia.Sage200.Finance.Server.Types.Stock.StockBrowseDTO> GetStockItems(bool ignoreInActiveProducts)
		{
			List<Prilelia.Sage200.Finance.Server.Types.Stock.StockBrowseDTO> results = new List<Finance.Server.Types.Stock.StockBrowseDTO>();

			var stockItems = _stockSDAO.Stocks();
			foreach (var item in stockItems)
			{
				// Only the exact statuses "Active" and "Inactive" are kept, and with
				// ignoreInActiveProducts true only "Active" remains. For example, "Active" passes
				// either way, "Inactive" passes only when the flag is false, and any other status
				// is dropped in both modes.
				if (ignoreInActiveProducts == false)
				{
					if (item.Status == "Inactive" || item.Status == "Active")
					{
						results.Add(item);
					}
				}
				else //ignoreInActiveProducts == True
				{
					if (item.Status == "Active")
					{
						results.Add(item);
					}
				}
			}
			return results;
		}

		public List<StockBrowseDTO> GetStockItemsByProductGroup(string productGroup, bool ignoreInActiveProducts)
		{
			// The filtered browse variants pass ignoreInActiveProducts down to the SDAO, unlike
			// GetStockItems, which filters here.
			return _stockSDAO.GetStockItemsByProductGroup(productGroup, ignoreInActiveProducts);
		}

		public List<StockBrowseDTO> GetStockItemsByWarehouse(string warehouseName, bool ignoreInActiveProducts)
		{
			return _stockSDAO.GetStockItemsByWarehouse(warehouseName, ignoreInActiveProducts);
		}

		public List<StockBrowseDTO> GetStockItemsByProductGroupAndWarehouse(string productGroup, string warehouseName, bool ignoreInActiveProducts)
		{
			return _stockSDAO.GetStockItemsByProductGroupAndWarehouse(productGroup, warehouseName, ignoreInActiveProducts);
		}

		public List<CodeAndNameDTO> GetStockUnits()
		{
			return _stockSDAO.GetStockUnits();
		}

		public List<SupplierBrowseDTO> GetSuppliers()
		{
			return _supplierDAO.GetSuppliers(false);
		}
		public List<CodeAndNameDTO> GetLabelPrintingOptions()
		{
			return _stockSDAO.GetLabelPrintingOptions();
		}

		public CategoriesDTO GetStockSearchCategories(string productCode, string productGroupCode)
		{
			FailureValidator<CategoriesDTO> validationFailures = new FailureValidator<CategoriesDTO>();
			CategoriesDTO portal = new CategoriesDTO();

			// A non-blank product group takes precedence over the product code. When the lookup
			// returns null, a failure keyed CategoriesProductGroupNotFound or
			// CategoriesProductNotFound is added against the DTO, whose Categories stays null. The
			// same DTO is returned on every path.
			if (!string.IsNullOrWhiteSpace(productGroupCode))
			{
				portal.Categories = _categoryDAO.GetCategoriesByProductGroup(productGroupCode, _cacheManager);

				if (portal.Categories == null)
				{
					validationFailures.AddValidationFailure(portal, "CategoriesProductGroupNotFound", new[] { productGroupCode });

					return portal;
				}
			}
			else
			{
				portal.Categories = _categoryDAO.GetCategoriesByStockCode(productCode, _cacheManager);

				if (portal.Categories == null)
				{
					validationFailures.AddValidationFailure(portal, "CategoriesProductNotFound", new[] { productCode });

					return portal;
				}
			}
			return portal;
		}

		public List<CategoryDTO> GetSearchCategoriesFromStockCode(string code)
		{
			return _categoryDAO.GetCategoriesByStockCode(code);
		}
		/// <summary>
		/// Explicit interface members map the interface's names, some spelled differently, onto the
		/// public methods.
		/// </summary>
		List<CategoryDTO> IStockAPI.GetSearchCategoriesFromStockItem(string code)
		{
			return GetSearchCategoriesFromStockCode(code);
		}

		public List<CodeAndNameDTO> GetLeadTimeUnits()
		{
			// Each TimeUnitEnum member name becomes an entry with an empty code and every "Enum"
			// substring removed, so a member named XEnum would give X.
			return Enum.GetNames(typeof(TimeUnitEnum)).Select(e => new CodeAndNameDTO(string.Empty, e.Replace("Enum", string.Empty))).ToList();
		}

		public List<CodeAndNameDTO> GetPricingSource()
		{
			return _stockServerDAO.GetPricingSource();
		}

		public List<StockDto> GetStockItemInWarehouse(List<string> codes, string warehouse)
		{
			return _stockServerDAO.GetStockItemsInWarehouse(codes, warehouse);
		}

		public List<CodeAndNameDTO> GetShelfLifeType()
		{
			return _stockServerDAO.GetShelfLifeType();
		}

		public List<CodeAndNameDTO> GetAutoGeneratedOptions()
		{
			return _stockServerDAO.GetAutoGeneratedOptions();
		}

		public List<CodeAndNameDTO> GetTraceableTypes()
		{
			return _stockServerDAO.GetTraceableTypes();
		}

		public List<CodeAndNameDTO> GetSeparatorCharacters()
		{
			return _stockServerDAO.GetAutoGenerateSeparatorCharacters();
		}
		List<CodeAndNameDTO> IStockAPI.GetSeperatorCharacters()
		{
			return GetSeparatorCharacters();
		}

		protected override PersistentObject GetData(string code)
		{
			// The base class's lookup of a persistent object by code is served by the stock SDAO's
			// GetStockItem.
			return _stockSDAO.GetStockItem(code);
		}

		public List<CodeAndNameDTO> GetCostCentres()
		{
			// RegisterInstancesAndReset runs before each of the three nominal lookups in this
			// group.
			RegisterInstancesAndReset();
			return _nominalAccountSDAO.GetCostCentres();
		}

		public List<CodeAndNameDTO> GetDepartments()
		{
			RegisterInstancesAndReset();
			return _nominalAccountSDAO.GetDepartments();
		}

		public List<NominalAccountBrowseDTO> GetNominalCodes()
		{
			RegisterInstancesAndReset();
			return _nominalAccountSDAO.GetNominalAccounts();
		}

		public List<CodeAndNameDTO> GetBOMOptions()
		{
			return _stockServerDAO.BOMOptions();
		}
		List<CodeAndNameDTO> IStockAPI.BOMOptions()
		{
			return GetBOMOptions();
		}
		public List<CodeAndNameDTO> GetCostHeadings()
		{
			return _stockServerDAO.GetCostHeadings();
		}

		/// <summary>
		/// Get the default warehouse of a work stock item provided stockcode
		/// </summary>
		/// <param name="stockCode"></param>
		/// <returns></returns>
		public List<CodeAndNameDTO> GetDefaultWarehouses(string stockCode)
		{
			return _stockServerDAO.GetDefaultWarehouses(stockCode);
		}

		public List<CodeAndNameDTO> BuiltOrBoughtOption()
		{
			return _stockServerDAO.BuiltOrBoughtOption();
		}
		List<CodeAndNameDTO> IStockAPI.BuiltOrBoughtOptions()
		{
			return BuiltOrBoughtOption();
		}
		protected override void AddCriteria(Criteria criteria, List<PersistentObject> items)
		{
			// We need to explicitly use all these criteria otherwise other criteria will pollute
			// the finished report.

			Criterion criterion = criteria.Add();

			// Only the StockItemCode criterion receives values: the code of each item, in order.
			// Every entry in items must be a StockItem, or the foreach cast throws.
			criterion.Name = "StockItemCode";
			List<object> stockItems = new List<object>();
			foreach (StockItem stockItem in items)
			{
				stockItems.Add(stockItem.Code);
			}
			criterion.Values = stockItems.ToArray();

			// Each criteria.Add returns a new criterion, assigned to the same variable. The ones
			// that follow are only named and get no values.
			criterion = criteria.Add();
			criterion.Name = "SOPProduct";

			criterion = criteria.Add();
			criterion.Name = "StockItemTypeID";

			criterion = criteria.Add();
			criterion.Name = "ProductGroupCode";

			criterion = criteria.Add();
			criterion.Name = "StockItemStatus";

			criterion = criteria.Add();
			criterion.Name = "RCV";

			criterion = criteria.Add();
			criterion.Name = "SearchValueID_1";

			criterion = criteria.Add();
			criterion.Name = "SearchValueID_2";

			criterion = criteria.Add();
			criterion.Name = "SearchValueID_3";

			criterion = criteria.Add();
			criterion.Name = "StockItemAnalysisCode1";

			criterion = criteria.Add();
			criterion.Name = "StockItemAnalysisCode2";

			criterion = criteria.Add();
			criterion.Name = "StockItemAnalysisCode3";

			criterion = criteria.Add();
			criterion.Name = "StockItemAnalysisCode4";

			criterion = criteria.Add();
			criterion.Name = "StockItemAnalysisCode5";

			criterion = criteria.Add();
			criterion.Name = "ProductGroupBatchSerialType";

			criterion = criteria.Add();
			criterion.Name = "ItemBatchSerialType";
		}
	}
}
