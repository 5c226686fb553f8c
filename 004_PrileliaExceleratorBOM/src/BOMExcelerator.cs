/*
 * Drives a bill-of-materials workbook on top of TransactionsExceleratorBase, whose batch save and
 * validation are what Save and Validate forward to. DownloadBOM lets the user pick stock codes
 * through the StockCodes browse, fetches their BOMs through the IBOMAPI proxy and writes them to
 * the sheet from row 1. On save, LoadSheet reads the sheet into a BOMBaseDTO, which is kept in
 * _BOMBaseDTO and exposed through BusinessDTO. Before returning it, LoadSheet classifies each
 * detail line by its component warehouse text.
 */
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.IxleVo.Distribution.Browse;
using Prilelia.IxleVo.BOM;
using Prilelia.IxleVo.Distribution.Types;
using Prilelia.IxleVo.Distribution.Types.ST;
using Prilelia.IxleVo.Finance.Types;
using Prilelia.IxleVo.Finance.Types.BOM;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.BOM
{
    public class BOMExcelerator : IxleVo.TransactionsExceleratorBase
    {
        readonly IBOMAPI  _proxy;
        private BOMBaseDTO _BOMBaseDTO;

        /// <summary>
        /// When the proxy also implements ILicencingAPI, it is flagged as used from Excelerator;
        /// any other proxy is used unchanged.
        /// </summary>
        public BOMExcelerator(IBOMAPI proxy)
            :base (proxy)
        {
            _proxy = proxy;
          if (_proxy is ILicencingAPI)
            ((ILicencingAPI)_proxy).IsExcelerator = true;
            
        }

        protected override string ProgramName
        {
            get { return "Sage1000BOMExcelerator"; }
        }

        public void Save()
        {
            SaveBatch();
        }

        public void Validate()
        {
            ValidateBatch();
        }

        public IDistributionBrowseAPI DistributionBrowseAPI { get; set; }
        public Browses.StockCodes StockCodes { get; set; }

        /// <summary>
        /// StockCodes and DistributionBrowseAPI must be set beforehand, and the browse API is
        /// handed to the browse on every call. Nothing further happens if the user selects no rows.
        /// </summary>
        public void DownloadBOM()
        {
            this.ValidateRanges();
            StockCodes.DistributionBrowseAPI = DistributionBrowseAPI;
            StockCodes.DisplayBrowse();
            if(StockCodes.ItemSource.SelectedData != null && StockCodes.ItemSource.SelectedData.Count > 0)
            {
                // Ranges are cleared before GetData runs, so the sheet is left empty when no data
                // is found.
                SpreadsheetIOAPI.ClearAllRanges();
                List<StockCodeBrowseDTO> stockCodeTemp = new List<StockCodeBrowseDTO>();
                // Each selected item is cast to StockCodeBrowseDTO; an item of another type throws
                // InvalidCastException.
                foreach (StockCodeBrowseDTO item in StockCodes.ItemSource.SelectedData)
                {
                    stockCodeTemp.Add(item);
                }
                var result = _proxy.GetData(stockCodeTemp);
                if (result != null && result.Count > 0)
                {
                    int rowIndex = 1;
                    SpreadsheetIOAPI.PutDTOListToSheet(result, ref rowIndex);
                }
                else
                {
                    HandleAlert("Data not found for selected Stock Codes!");
                }
            }
        }

        protected override IMainBusinessObject BusinessDTO
        {
            get { return _BOMBaseDTO; }
            // The setter casts, so assigning anything other than a BOMBaseDTO throws.
            set { _BOMBaseDTO = (BOMBaseDTO)value; }
        }

        protected override string SavedMessage(IMainBusinessObject result)
        {
            HideProgress(); return "Save successfully";
        }

        protected override string HelpFileName
        {
            get { return ""; }
        }
        protected override void AddExcelMetaData(API.Types.MetaData.MetaDataDefinition apiMetadata)
        {
        }

        protected override IMainBusinessObject LoadSheet()
        {
            _BOMBaseDTO = (BOMBaseDTO)SpreadsheetIOAPI.LoadSheet<BOMBaseDTO>();
            HideProgress();
            
            // A null Children list skips this check; only an empty list raises the error.
            if(_BOMBaseDTO.Children != null && _BOMBaseDTO.Children.Count == 0)
            {
                throw new Exception("No BOM data found. Perhaps you are missing Warehouse/Product.");
            }

            foreach (BOMHeaderDTO headerDTO in _BOMBaseDTO.BOMHeaderList)
            {
                foreach (BOMDetailDTO detailDTO in headerDTO.BOMDetailList)
                {
                    // A blank or whitespace warehouse marks a comment line. A warehouse equal to
                    // "d" after trailing spaces are trimmed, for example "d  ", marks an
                    // instruction line. Any other value leaves LineType as loaded.
                    if (string.IsNullOrWhiteSpace(detailDTO.ComponentWarehouse))
                        detailDTO.LineType = EnumLineType.Comment;
                    else if (detailDTO.ComponentWarehouse.TrimEnd() == "d")
                        detailDTO.LineType = EnumLineType.Instruction;
                }
            }
            return _BOMBaseDTO;
        }

        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {
            
        }
    }
}
