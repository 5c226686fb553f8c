/*
 * Builds a MessageMapper over a MessageSource of three UK map classes and checks that
 * MapErrorMessage fills each ErrorMessageDTO in place. Ids from two different maps get their
 * texts, and an unknown id is only flagged.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Common;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Xunit;

namespace Prilelia.Tests.FinanceServer
{
    // The modules hand 058's message maps to their MessageSource by class; each class finds its
    // own texts, with the parameters filled in.
    public class MessageMapTests
    {
        [Fact]
        public void EachMapFindsItsTexts()
        {
            var mapper = new MessageMapper(new MessageSource(new List<Type> { typeof(traderMessageMapUK), typeof(ledgerMessageMapUK), typeof(LedgerAllocationMessageMapUK) }));
            // The parameter appears quoted inside the filled text.
            var duplicate = new ErrorMessageDTO { MessageId = "CompanyValidator.DuplicateCustomer", Parameters = new[] { "ABB001" } };
            var unbalanced = new ErrorMessageDTO { MessageId = "AllocationAmountDoNotBalance" };
            var unknown = new ErrorMessageDTO { MessageId = "NoSuchMessage" };

            mapper.MapErrorMessage(duplicate);
            mapper.MapErrorMessage(unbalanced);
            mapper.MapErrorMessage(unknown);

            Assert.Equal("Unable to save the account as the account 'ABB001' already exists", duplicate.Description);
            Assert.Equal("The allocation amount does not balance.", unbalanced.Description);
            // An unknown id does not throw; it leaves IdMappedOK false.
            Assert.False(unknown.IdMappedOK);
        }
    }
}
