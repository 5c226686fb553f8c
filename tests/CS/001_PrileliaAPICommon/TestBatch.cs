/*
 * Shared test types for the API tests: line and batch DTOs, a licence check double, a licence
 * service, a validator and a business API. TestBatchDTO builds numbered lines under one batch,
 * each line optionally with its own detail lines. TestAPI's InternalValidate runs
 * LineCodeValidator over the batch's top-level lines, and the tests read the resulting messages
 * from the batch's ErrorList. The BusinessAPI tests expect the licence double to be asked for
 * TestLicence's code before InternalValidate runs.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Common;
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Enums;

namespace Prilelia.Tests.APICommon
{
    // A batch of lines, as the modules' DTOs are built on 102.
    public class TestLineDTO : BusinessDTO
    {
        [DTOField("Code", 8)]
        public string Code { get; set; }

        [DTOField("Price", 0)]
        public double Price { get; set; }

        /// <summary>
        /// Detail lines: a line can own child lines of its own type, and Children returns this same
        /// list.
        /// </summary>
        public TestLines Lines { get; } = new TestLines();

        /// <summary>
        /// The setter ignores any assignment, so Children always stays this Lines list.
        /// </summary>
        public override IChildrenList Children { get => Lines; set { } }
    }

    public class TestLines : BusinessListBase<TestLineDTO>
    {
    }

    public class TestBatchDTO : MainBusinessDTO
    {
        public TestBatchDTO(int lines, int detailsPerLine = 0)
        {
            // Ties the list to this batch before any line is added; the validator tests then read
            // line messages from the batch's ErrorList.
            Lines.SetParent(this);
            for (var i = 1; i <= lines; i++)
            {
                // SourceId is the line's 1-based number, so the second line gets 2. That number
                // feeds the CodeRequired parameter and the SourceId of the error. Detail lines are
                // left with the default SourceId.
                var line = new TestLineDTO { Code = "L" + i, SourceId = i };
                for (var d = 0; d < detailsPerLine; d++)
                {
                    // Detail codes restart at D0 on every line, so one line with three details
                    // holds D0, D1 and D2.
                    line.Lines.Add(new TestLineDTO { Code = "D" + d });
                }
                Lines.Add(line);
            }
        }

        public TestLines Lines { get; } = new TestLines();

        public override IChildrenList Children { get => Lines; set { } }
    }

    // The one double: the licence check that the program hands to every business API.
    public class LicenceCheckDouble : ILicenceCheck
    {
        /// <summary>
        /// Defaults to unlicensed, so a freshly made double leads the API to refuse.
        /// </summary>
        public LicenceDataDTO Summary { get; set; } = new LicenceDataDTO { IsLicenced = false };
        /// <summary>
        /// Records every product code asked for, in the order they were asked.
        /// </summary>
        public List<string> AskedFor { get; } = new List<string>();

        public LicenceDataDTO GetLicenceSummary(string productCode)
        {
            AskedFor.Add(productCode);
            return Summary;
        }

        /// <summary>
        /// Always Standard, whatever Summary holds; the demo test sets its licence type through
        /// Summary instead.
        /// </summary>
        public LicenceType LicenceType => LicenceType.Standard;
    }

    public class TestLicence : LicenceService
    {
        public override string ProductCode => "TST";
        public override string EnterpriseProductCode => "TSTENT";
    }

    // Lines need a code; the message takes the line's number.
    public class LineCodeValidator : DTOValidatorBase<TestLineDTO>
    {
        protected override bool InternalValidate(TestLineDTO line)
        {
            // A null or empty code fails. The CodeRequired message then takes the SourceId as its
            // only parameter and points at the Code property.
            if (!string.IsNullOrEmpty(line.Code)) return true;
            AddMessage(line, "CodeRequired", Convert.ToString(line.SourceId), l => l.Code);
            return false;
        }
    }

    // A module's API as the server parts write one: licence services and validators of its own.
    public class TestAPI : BusinessAPI
    {
        public TestAPI(ILicenceCheck licenceCheck, IMessageMapper messageMapper) : base(licenceCheck, messageMapper)
        {
        }

        public int ValidateRuns { get; private set; }

        protected override LicenceService LicenceServiceFactory() => InternalLicenceServiceFactory<TestLicence, TestLicence>();

        public override MainBusinessDTO Save(MainBusinessDTO batchDTO) => throw new NotSupportedException();

        protected override MainBusinessDTO InternalValidate(MainBusinessDTO batchDTO, ValidationMode validationMode)
        {
            // Counts the runs that really happen, so a test can see whether the base class stopped
            // a call before it reached here.
            ValidateRuns++;
            var validator = new LineCodeValidator();
            // Only the top-level lines are validated; the detail lines under each line are never
            // visited.
            foreach (TestLineDTO line in batchDTO.Children)
            {
                validator.Validate(line);
            }
            return batchDTO;
        }
    }
}
