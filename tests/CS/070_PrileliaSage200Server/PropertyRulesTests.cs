using System.Collections.Generic;
using Prilelia.API.Common.MetaData;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Xunit;

namespace Prilelia.Tests.Sage200Server
{
    // A batch of accounts as the modules' DTOs are built, checked by a property validator on
    // DTOPropertyValidatorBase over the DTOs' metadata, as the customers and suppliers servers
    // check theirs.
    public class AccountDTO : CompanyBusinessDTO
    {
        [DTOField("Account Reference", 8)]
        public string Reference { get; set; }

        [DTOField("Name", 20)]
        public string Name { get; set; }
    }

    public class Accounts : BusinessListBase<AccountDTO>
    {
    }

    public class AccountBatchDTO : MainBusinessDTO
    {
        [DTOField("Accounts", SpecialProperties.ChildList)]
        public Accounts Rows { get; } = new Accounts();

        public override IChildrenList Children { get => Rows; set { } }

        public AccountBatchDTO(params AccountDTO[] rows)
        {
            Rows.SetParent(this);
            var row = 1;
            foreach (var account in rows)
            {
                account.SourceId = row++;
                Rows.Add(account);
            }
        }
    }

    public class AccountPropertyValidator : DTOPropertyValidatorBase<AccountDTO>
    {
        public AccountPropertyValidator() : base(() => DTOUtils.GetDTOInformation(typeof(AccountBatchDTO)))
        {
        }
    }

    public class PropertyRulesTests
    {
        [Fact]
        public void TooLongAValueComesBackOnItsRow()
        {
            var group = new ValidatorGroup(new List<IDTOValidator> { new AccountPropertyValidator() });
            var ok = new AccountDTO { Reference = "ABB001", Name = "Abbey Retail Ltd" };
            var tooLong = new AccountDTO { Reference = "ABBEYRETAIL", Name = "Abbey" };
            var batch = new AccountBatchDTO(ok, tooLong);

            Assert.True(group.Validate(ok));
            Assert.False(group.Validate(tooLong));

            var error = Assert.Single(batch.ErrorList);
            Assert.Equal("InvalidLengthString", error.MessageId);
            Assert.Equal(2, error.SourceId);
            Assert.Contains("ABBEYRETAIL", error.Parameters);
        }
    }
}
