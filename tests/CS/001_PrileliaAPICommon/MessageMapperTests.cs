/*
 * Tests how MessageMapper fills an error message's Description and Context from the resources
 * named by MessageMap. A message the mapper cannot resolve keeps the Description it arrived with
 * and has IdMappedOK false. The group message id, with its base parameters, is what builds the
 * Context.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Common;
using Prilelia.DTO.Base;
using Xunit;

namespace Prilelia.Tests.APICommon
{
    public class MessageMapperTests
    {
        private static readonly MessageMapper Mapper = new MessageMapper(new MessageSource(new List<Type> { typeof(MessageMap) }));

        [Fact]
        public void UnmappedOrMisformattedMessagesKeepTheirText()
        {
            // Neither id exists in the resources, so Description stays as sent and Context reports
            // the unmapped group id.
            var unknown = new ErrorMessageDTO { MessageId = "NoSuchId", Description = "as sent", GroupMessageID = "NoSuchGroup" };
            Mapper.MapErrorMessage(unknown);
            Assert.Equal("as sent", unknown.Description);
            Assert.False(unknown.IdMappedOK);
            Assert.Equal("Context id NoSuchGroup not mapped", unknown.Context);

            // NeedsTwo takes two parameters. Given only one, mapping fails and the text sent is
            // kept rather than formatted.
            var tooFewParameters = new ErrorMessageDTO { MessageId = "NeedsTwo", Parameters = new[] { "one" }, Description = "as sent" };
            Mapper.MapErrorMessage(tooFewParameters);
            Assert.Equal("as sent", tooFewParameters.Description);
            Assert.False(tooFewParameters.IdMappedOK);
        }

        [Fact]
        public void GroupMessageGivesTheContext()
        {
            // With two parameters NeedsTwo formats to "a and b". CodeRequired with base parameter
            // 7 gives the line's context.
            var message = new ErrorMessageDTO { MessageId = "NeedsTwo", Parameters = new[] { "a", "b" }, GroupMessageID = "CodeRequired", GroupBaseParameters = new[] { "7" } };
            Mapper.MapErrorMessage(message);
            Assert.Equal("a and b", message.Description);
            Assert.Equal("Line 7 has no code", message.Context);
        }
    }
}
