/*
 * Exposes bill-of-materials operations, passing reads straight to injected DAOs and the
 * distribution browse API, and running a validate-then-write path for saves. Save casts the batch
 * to BOMBaseDTO and runs InternalValidation. Only when every checked header and line passes does
 * SaveList replace each stored bill by deleting it and then inserting it again. Validate runs the
 * same checks with FastValidate off and returns the batch's error list.
 */
using Prilelia.API.Common.Validation;
using Prilelia.API.Framework.Licence;
using Prilelia.DTO.Base;
using Prilelia.IxleVo.Common.Core;
using Prilelia.IxleVo.Distribution.Types;
using Prilelia.IxleVo.Distribution.Types.ST;
using Prilelia.IxleVo.Finance.Types.BOM;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;


namespace Prilelia.IxleVo.BOM
{
    public class BOMAPI : SEBusinessAPI, IBOMAPI
    {
        [IgnoreDataMember]
        public IBOMDAO BOMDAO { get; set; }
        [IgnoreDataMember]
        public ISpecialMaterialDAO SpecialMaterialDAO { get; set; }
        [IgnoreDataMember]
        public IDistributionBrowseAPI DistributionBrowseAPI { get; set; }

        public Spring.Transaction.IPlatformTransactionManager TransactionManager { get; set; }
        public IDTOValidatorGroup HeaderValidatorGroup { get; set; }
        public IDTOValidatorGroup DetailValidatorGroup { get; set; }

        public List<CodeAndNameDTO> GetUnits()
        {
            var units = BOMDAO.GetUnits();
            return units;
        }

        /// <summary>
        /// Validation failures do not throw: nothing is written, and the same batch comes back with
        /// its ErrorList filled by InternalValidation.
        /// </summary>
        public override MainBusinessDTO Save(MainBusinessDTO batchDTO)
        {
            if (batchDTO == null)
                throw new Exception("No data to save");

            var BomHeaders = (BOMBaseDTO)batchDTO;

            if (InternalValidation(BomHeaders, false))
                SaveList(BomHeaders.BOMHeaderList);
            return batchDTO;

        }
        /// <summary>
        /// An existing bill is replaced rather than updated: its header and lines are deleted and
        /// the item is inserted again. A failed delete throws and stops the loop, so later items in
        /// the list are not processed.
        /// </summary>
        private void SaveList(BOMHeaderList bomList)
        {
            foreach (var item in bomList)
            {
                if (!item.IsNew)
                {
                    if (!this.BOMDAO.Delete(item.Warehouse, item.Product))
                        throw new Exception("Unable to delete the stored bill of materials " + item.Warehouse + " " + item.Product);
                }                                    
                this.BOMDAO.Insert(item);
            }
        }

        public override System.Collections.Generic.IList<Prilelia.DTO.Base.ErrorMessageDTO> Validate(MainBusinessDTO batchDTO)
        {
            var BomHeaders = (BOMBaseDTO)batchDTO;
            InternalValidation(BomHeaders, true);
            return batchDTO.ErrorList;
        }

        /// <summary>
        /// Returns true only when every header passes, and every line of each passing header passes
        /// too. FastValidate is on for saves and off for validate-only calls. A header that fails
        /// is skipped without checking its lines, so line errors for that header stay unreported
        /// until the header passes.
        /// </summary>
        private bool InternalValidation(BOMBaseDTO batchDTO, bool validationOnlyMode)
        {
            bool ret = true;
            // The licence is checked first (demo licences take at most 5 lines on each level).
            CheckValidLicence(batchDTO, 5, 5, 5);
            ResetValidationErrors();

            HeaderValidatorGroup.FastValidate = !validationOnlyMode;
            DetailValidatorGroup.FastValidate = !validationOnlyMode;

            foreach (var header in batchDTO.BOMHeaderList)
            {
                if (!HeaderValidatorGroup.Validate(header))
                {
                    ret = false;
                    continue;
                }

                foreach (var det in header.BOMDetailList)
                {
                    if (!DetailValidatorGroup.Validate(det))
                        ret = false;

                }
            }

            // Runs on both outcomes, so the batch's error list is refreshed whether validation
            // passed or failed.
            MapMessagesInList(batchDTO.ErrorList);

            return ret;
        }
        /// <summary>
        /// Excelerator callers get BOMExLicence; all others get BOMLicence.
        /// </summary>
        protected override LicenceService LicenceServiceFactory()
        {
            if (IsExcelerator)
                return new BOMExLicence();
            else
                return new BOMLicence();
        }

        public List<SpecialMaterialDTO> GetSpecialMaterials(List<string> codes)
        {
            return SpecialMaterialDAO.GetSpecialMaterials(codes);
        }

        public IList<StockCodeBrowseDTO> GetStocks()
        {
            return this.DistributionBrowseAPI.GetStockCodes();
        }

        public List<BOMHeaderDTO> GetData(List<StockCodeBrowseDTO> codes)
        {
            return this.BOMDAO.GetData(codes);
        }
    }
}
