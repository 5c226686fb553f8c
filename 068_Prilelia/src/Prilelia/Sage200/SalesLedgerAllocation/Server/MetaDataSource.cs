/*
 * Supplies the module's metadata definition, built by the shared DTO helper from the
 * SalesAllocationBaseDTO type.
 */
using Prilelia.API.Common.MetaData;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using System;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server
{
    public class MetaDataSource : IMetaDataSource
    {
        public MetaDataDefinition GetMetaData()
        {
            // The cast tells the compiler which overload should take the null second argument.
            return DTOUtils.GetDTOInformation(typeof(SalesAllocationBaseDTO), (Action<MetaDataDefinition>)null);
        }
    }
}
