/*
 * Logs ActFramework directly on to databases written by Host.Database, without a UI host. The
 * tests check the lookup of the user's own record, refusal of unknown users and of data access
 * before LogOn, and that a value written through a field descriptor survives into a second logon.
 * A last test checks the message a Service gives without a host.
 */
using System;
using Act.Framework;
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
            // Logon is refused when no contact has the user's full name.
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
            // No seeded record has TBL_CONTACT.PHONE, so the first read is null.
            Assert.Null(field.GetValue(framework.Contacts.GetMyRecord()));

            field.SetValue(framework.Contacts.GetMyRecord(), 12.5m);

            ActFramework again = LogOn();
            // The decimal 12.5 reads back after a fresh logon as the string "12.5", so SetValue
            // stores the value and reads return it as text.
            Assert.Equal("12.5", again.Contacts.GetContactFieldDescriptor("TBL_CONTACT.PHONE").GetValue(again.Contacts.GetMyRecord()));
        }

        [Fact]
        public void ServiceWithoutHostSaysSo()
        {
            Assert.Equal("ActApplication is null", new Service(null).CurrentActContactFullName);
        }
    }
}
