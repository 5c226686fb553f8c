/*
 * Tests that the business API's Validate consults the licence check before any validation of its
 * own. An unlicensed product is refused, a licensed one gets validator messages mapped to readable
 * text, and a demo licence caps a batch at five lines and five details per line. Each test builds
 * a TestAPI over a LicenceCheckDouble. The product codes the double records and the API's
 * ValidateRuns counter show which steps actually ran.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Xunit;

namespace Prilelia.Tests.APICommon
{
    public class BusinessAPITests
    {
        /// <summary>
        /// Builds the API with a message mapper that reads the resources named by MessageMap, with
        /// IsExcelerator set to true in every test here.
        /// </summary>
        private static TestAPI CreateAPI(LicenceCheckDouble licenceCheck) =>
            new TestAPI(licenceCheck, new MessageMapper(new MessageSource(new List<Type> { typeof(MessageMap) })))
            {
                IsExcelerator = true
            };

        [Fact]
        public void UnlicencedValidateIsRefused()
        {
            var licenceCheck = new LicenceCheckDouble();
            var api = CreateAPI(licenceCheck);

            // The double's default summary has IsLicenced false, so the test expects a
            // LicenceException whose text starts with TestLicence's product code.
            var ex = Assert.Throws<LicenceException>(() => api.Validate(new TestBatchDTO(1)));

            Assert.Equal("TST Error: Product not licenced", ex.Message);
            // The check is asked exactly once, for TestLicence's ProductCode and not its
            // enterprise code.
            Assert.Equal(new[] { "TST" }, licenceCheck.AskedFor);
            // ValidateRuns staying 0 shows the refusal comes before InternalValidate is reached.
            Assert.Equal(0, api.ValidateRuns);
        }

        [Fact]
        public void LicencedValidateReturnsMappedMessages()
        {
            var api = CreateAPI(new LicenceCheckDouble { Summary = new LicenceDataDTO { IsLicenced = true, LicenceType = LicenceType.Standard } });
            var batch = new TestBatchDTO(3);
            // Blanking the second line's code makes LineCodeValidator add one CodeRequired
            // message, whose parameter is that line's SourceId of 2.
            batch.Lines[1].Code = "";

            var errors = api.Validate(batch);

            var error = Assert.Single(errors);
            Assert.Equal("Line 2 has no code", error.Description);
            // IdMappedOK shows the mapper found the message id, and SourceId carries back which
            // line failed.
            Assert.True(error.IdMappedOK);
            Assert.Equal(2, error.SourceId);
        }

        [Fact]
        public void DemoLicenceAllowsFiveLinesAndFiveDetails()
        {
            var demo = new LicenceCheckDouble { Summary = new LicenceDataDTO { IsLicenced = true, LicenceType = LicenceType.Demo } };
            var api = CreateAPI(demo);
            var exceeded = 0;
            // Counts each time the API reports that a demo limit was exceeded.
            api.DemoLicenceExceeded = () => exceeded++;

            api.Validate(new TestBatchDTO(5, 5));
            Assert.Equal(1, api.ValidateRuns);

            var tooManyLines = Assert.Throws<Exception>(() => api.Validate(new TestBatchDTO(6)));
            Assert.Equal("TST Error: Demo licences are limited to a maximum of 5 lines", tooManyLines.Message);
            // Six details on one line is also over the limit. Both refusals call
            // DemoLicenceExceeded and neither reaches InternalValidate, so ValidateRuns stays at
            // 1.
            Assert.Throws<Exception>(() => api.Validate(new TestBatchDTO(2, 6)));
            Assert.Equal(2, exceeded);
            Assert.Equal(1, api.ValidateRuns);
        }
    }
}
