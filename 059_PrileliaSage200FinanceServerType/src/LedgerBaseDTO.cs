/*
 * Declares an abstract, serializable base for ledger DTOs that adds no members to
 * ExtendedMainBusinessDTO; IsReference keeps shared object identity across serialization.
 */
using System.Runtime.Serialization;

using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract(IsReference = true)]
    public abstract class LedgerBaseDTO: ExtendedMainBusinessDTO
    {
        protected LedgerBaseDTO() : base() { }
    }
}
