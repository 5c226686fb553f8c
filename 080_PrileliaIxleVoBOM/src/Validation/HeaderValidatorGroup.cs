/*
 * Supplies the header validators in a fixed order as the Validators list of the DTOValidatorGroup
 * base. StockValidator fills product details. AssemblyExistsValidator sets IsNew and the current
 * revision that RevisionNumberAndDateValidator needs. SequenceGenerator numbers the details after
 * the revision step has counted them.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.IxleVo.Finance.Types.BOM;
using Prilelia.DTO.Base;

namespace Prilelia.IxleVo.BOM.Validation
{
    public class HeaderValidatorGroup : DTOValidatorGroup
    {
        private List<IDTOValidator> _validators;

        public IDTOValidator DeleteLineValidator
        {
            get;
            set;
        }

        public IDTOValidator PhantomAssemblyIndValidator
        {
            get;
            set;
        }

        public IDTOValidator AssemblyExistsValidator
        {
            get;
            set;
        }

        public IDTOValidator RevisionNumberAndDateValidator
        {
            get;
            set;
        }

        public IDTOValidator SequenceGenerator
        {
            get;
            set;
        }

        public IDTOValidator StockValidator
        {
            get;
            set;
        }
        protected override List<IDTOValidator> Validators
        {
            get
            {
                // _validators is private and never assigned here, so the list is rebuilt from the
                // current properties on each read. Reordering it changes which fields are ready
                // for later validators.
                return _validators ?? new List<IDTOValidator>()
                {
                    PhantomAssemblyIndValidator,
                    StockValidator,
                    AssemblyExistsValidator,
                    RevisionNumberAndDateValidator,
                    SequenceGenerator,
                    DeleteLineValidator
                };
            }
        }
    }
}
