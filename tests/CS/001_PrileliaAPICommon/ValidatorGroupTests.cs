/*
 * Tests DTOValidatorGroup: the order it runs its validators in, how a critical failure ends the
 * run, and how ValidateDirtyOnly skips unchanged lines. It also tests a warning validator that
 * links its message to the property it names. Validators add their messages through the line they
 * check, so each test builds a one-line batch and reads the message ids from the batch's
 * ErrorList.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base.Enums;
using Xunit;

namespace Prilelia.Tests.APICommon
{
    public class ValidatorGroupTests
    {
        private class PriceValidator : DTOValidatorBase<TestLineDTO>
        {
            private readonly bool _critical;
            public PriceValidator(bool critical) { _critical = critical; }
            /// <summary>
            /// The critical flag also picks the message id, so the error list shows which of the
            /// two instances failed.
            /// </summary>
            public override bool IsCritical => _critical;

            protected override bool InternalValidate(TestLineDTO line)
            {
                if (line.Price >= 0) return true;
                AddMessage(line, _critical ? "Critical" : "Minor", "");
                return false;
            }
        }

        private class NegativePriceWarning : DTOWarningValidator<TestLineDTO>
        {
            /// <summary>
            /// A non-negative price passes. Otherwise the result is whatever IgnoreWarning returns,
            /// and the test below expects that to be false, with a message on Price.
            /// </summary>
            protected override bool InternalValidate(TestLineDTO line) => line.Price >= 0 || IgnoreWarning(line, "NegativePrice", l => l.Price);
        }

        private class LineGroup : DTOValidatorGroup
        {
            private readonly List<IDTOValidator> _validators;
            /// <summary>
            /// The validators are kept in the order given, and the expected message order below
            /// shows the group runs them in that order.
            /// </summary>
            public LineGroup(params IDTOValidator[] validators) { _validators = new List<IDTOValidator>(validators); }
            protected override List<IDTOValidator> Validators => _validators;
        }

        [Fact]
        public void FailingCriticalValidatorStopsTheGroup()
        {
            var batch = new TestBatchDTO(1);
            var line = batch.Lines[0];
            line.Price = -1;
            var last = new LineCodeValidator();
            // The order is the minor price check, then the critical price check, then the code
            // check. Both price checks fail on -1, and the critical failure stops the group, so
            // the blank code set below never gets a CodeRequired message.
            var group = new LineGroup(new PriceValidator(false), new PriceValidator(true), last) { ValidationMode = ValidationMode.Validation };
            line.Code = "";

            Assert.False(group.Validate(line));
            Assert.True(group.CriticalValidatorFailed);
            Assert.Equal(new[] { "Minor", "Critical" }, batch.ErrorList.ConvertAll(e => e.MessageId));

            // Unchanged lines are skipped when only dirty objects are validated.
            batch.ErrorList.Clear();
            line.IsNew = false;
            // ErrorList was cleared above, so the empty assertion below sees only this run.
            var dirtyOnly = new LineGroup(new PriceValidator(true)) { ValidateDirtyOnly = true };
            Assert.True(dirtyOnly.Validate(line));
            Assert.Empty(batch.ErrorList);
        }

        [Fact]
        public void PassingCriticalValidatorAfterAMinorFailureLetsTheGroupGoOn()
        {
            var batch = new TestBatchDTO(1);
            var line = batch.Lines[0];
            line.Code = "";
            // The critical price check passes because Price is 0, so both code checks still run
            // and each adds CodeRequired. CriticalValidatorFailed stays false even though the
            // group as a whole fails.
            var group = new LineGroup(new LineCodeValidator(), new PriceValidator(true), new LineCodeValidator()) { ValidationMode = ValidationMode.Validation };

            Assert.False(group.Validate(line));
            Assert.False(group.CriticalValidatorFailed);
            Assert.Equal(new[] { "CodeRequired", "CodeRequired" }, batch.ErrorList.ConvertAll(e => e.MessageId));
        }

        [Fact]
        public void AWarningGivenASourcePropertyIsLinkedToIt()
        {
            var batch = new TestBatchDTO(1);
            batch.Lines[0].Price = -1;

            Assert.False(new NegativePriceWarning().Validate(batch.Lines[0]));
            // ErrorneousProperty joins the DTO type name and the property name from the expression
            // given to IgnoreWarning, with a dot between them.
            Assert.Equal("TestLineDTO.Price", Assert.Single(batch.ErrorList).ErrorneousProperty);
        }
    }
}
