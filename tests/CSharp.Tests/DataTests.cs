using System;
using System.Linq;
using Act.Framework;
using Act.Framework.Lookups;
using MarshalingData;
using Xunit;

namespace Samples.Tests
{
    public class DataTests
    {
        private static ActFramework LogOn(string user = Host.User)
        {
            var framework = new ActFramework();
            framework.LogOn(@"C:\unused.PAD", user, "");
            return framework;
        }

        [Fact]
        public void MyRecordIsTheContactNamedAsTheUser()
        {
            Host.Database();
            Assert.Equal("Mary Jones", LogOn("Mary Jones").Contacts.GetMyRecord().FullName);
        }

        [Fact]
        public void UserWithoutContactRecordIsRefused()
        {
            Host.Database();
            Assert.Throws<UnauthorizedAccessException>(() => LogOn("Nobody Known"));
        }

        [Fact]
        public void DataAccessBeforeLogOnIsRefused()
        {
            Assert.Throws<InvalidOperationException>(() => new ActFramework().Contacts.GetContacts(null));
        }

        [Fact]
        public void MissingFieldReadsNullUntilWrittenAndSaved()
        {
            Host.Database();
            ActFramework framework = LogOn();
            var field = framework.Contacts.GetContactFieldDescriptor("TBL_CONTACT.PHONE", true);
            Assert.Null(field.GetValue(framework.Contacts.GetMyRecord()));

            field.SetValue(framework.Contacts.GetMyRecord(), 12.5m);

            ActFramework again = LogOn();
            Assert.Equal("12.5", again.Contacts.GetContactFieldDescriptor("TBL_CONTACT.PHONE").GetValue(again.Contacts.GetMyRecord()));
        }

        [Theory]
        [InlineData(OperatorEnum.EqualTo, "sales east", "Sales East")]
        [InlineData(OperatorEnum.NotEqualTo, "Support", "Sales East,Sales West")]
        [InlineData(OperatorEnum.Contains, "WEST", "Sales West")]
        [InlineData(OperatorEnum.StartsWith, "Sales", "Sales East,Sales West")]
        public void GroupLookupAppliesItsOperator(OperatorEnum op, string value, string expected)
        {
            Host.Database();
            ActFramework framework = LogOn();
            var lookup = framework.Lookups.LookupGroupsReplace(value, op, framework.Groups.GetGroupFieldDescriptor("TBL_GROUP.NAME", true));
            Assert.Equal(expected, string.Join(",", lookup.GetGroups(null)));
        }

        [Fact]
        public void ServiceWithoutHostSaysSo()
        {
            Assert.Equal("ActApplication is null", new Service(null).CurrentActContactFullName);
        }
    }
}
