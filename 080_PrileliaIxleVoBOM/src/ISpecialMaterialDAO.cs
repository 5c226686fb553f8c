/*
 * Declares one data-access lookup that returns special material records for a list of codes.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.IxleVo.Common;
using Prilelia.IxleVo.Finance.Types.BOM;
using Prilelia.IxleVo.Distribution.Types.ST;

namespace Prilelia.IxleVo.BOM
{
  public interface ISpecialMaterialDAO
  {
        List<SpecialMaterialDTO> GetSpecialMaterials(List<string> code);
    };
}
