/*
 * Runs the CSharp and VB sample classes against a host that Host.Start logs on to a database with
 * three contacts, three groups and two companies. xUnit builds a new instance for each test, so
 * every test gets its own freshly started host. Each test makes a sample through Sample, calls one
 * sample method, and then checks the host's CurrentViewName, ViewStatus or ApplicationState, or
 * the message box text captured by Host.Message. Where the sample picks a record at random, an
 * anchored regex accepts any of the seeded names.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Act.Framework.Lookups;
using Act.UI;
using Application.Samples;
using Xunit;

namespace Samples.Tests
{
    public class ApplicationSamplesTests
    {
        private readonly ActApplication app = Host.Start();

        /// <summary>A sample class as its caller sets it up: a logged-on host, and its framework in ACTFM too.</summary>
        private dynamic Sample(Type type, ActApplication host = null)
        {
            // dynamic lets one test body call the same member names on either sample type; the
            // calls are resolved at run time.
            dynamic sample = Activator.CreateInstance(type);
            // When no host is passed, the per-test host is used, and ACTFM is set from that same
            // host so both properties share one logged-on session.
            sample.ACTAPP = host ?? app;
            sample.ACTFM = (host ?? app).ActFramework;
            return sample;
        }

        [Theory]
        [InlineData(typeof(CSharp))]
        [InlineData(typeof(VB))]
        public void ShowsARandomContactGroupAndCompany(Type type)
        {
            dynamic sample = Sample(type);
            sample.ShowASpecificContact();
            Assert.Equal("Act.UI.IContactDetailView", app.CurrentViewName);
            // The shown contact only has to be one of all contacts from GetContacts(null), because
            // which contact is shown is not fixed.
            Assert.Contains(app.ApplicationState.CurrentContact.ID, app.ActFramework.Contacts.GetContacts(null).Select(c => c.ID));

            sample.ShowASpecificGroup();
            // The alternation lists all three seeded groups, so the test passes whichever group is
            // picked.
            Assert.Matches("^Act.UI.IGroupDetailView: group (Sales East|Sales West|Support)$", app.ViewStatus);
            sample.ShowASpecificCompany();
            Assert.Matches("^Act.UI.ICompanyDetailView: company (Acme Ltd|Blue River Foods)$", app.ViewStatus);
        }

        [Fact]
        public void ContactUniqueIdShowsCurrentContactsId()
        {
            // ContactUniqueID is passed as an Action, and the message box it shows must hold the
            // current contact's ID as a string.
            Assert.Equal(app.ApplicationState.CurrentContact.ID.ToString(), Host.Message(new CSharp { ACTAPP = app }.ContactUniqueID));
        }

        [Theory]
        [InlineData(typeof(CSharp))]
        [InlineData(typeof(VB))]
        public void SwitchesViews(Type type)
        {
            dynamic sample = Sample(type);
            sample.ShowGroupDetailView();
            Assert.Equal("Act.UI.IGroupDetailView", app.CurrentViewName);
            sample.ShowCompanyDetailView();
            Assert.Equal("Act.UI.ICompanyDetailView", app.CurrentViewName);
            sample.ShowOpportunityListView();
            Assert.Equal("Act.UI.IOpportunityListView: opportunities of all records", app.ViewStatus);
        }

        [Theory]
        [InlineData(typeof(CSharp))]
        [InlineData(typeof(VB))]
        public void ChangesGroupListByFieldLookup(Type type)
        {
            dynamic sample = Sample(type);
            // StartsWith "Sales" matches two of the three seeded groups; they are compared by
            // name, in seed order.
            Assert.Equal(new[] { "Sales East", "Sales West" }, Names(sample.ChangeGroupList("TBL_GROUP.NAME", OperatorEnum.StartsWith, "Sales")));
            Assert.Empty(sample.ChangeGroupList("TBL_GROUP.NAME", OperatorEnum.EqualTo, "Nothing Like It"));
            // A lookup that matches nothing also empties CurrentGroupList, so the sample replaces
            // the host's group list with the lookup result.
            Assert.Empty(app.ApplicationState.CurrentGroupList);
        }

        [Fact]
        public void ChangesCompanyListByFieldLookup()
        {
            // The lowercase "river" still finds "Blue River Foods", so Contains here does not
            // depend on case; the next line checks that the result also becomes the current
            // company list.
            Assert.Equal(new[] { "Blue River Foods" }, Names(Sample(typeof(CSharp)).ChangeCompanyList("TBL_COMPANY.NAME", OperatorEnum.Contains, "river")));
            Assert.Equal(new[] { "Blue River Foods" }, Names(app.ApplicationState.CurrentCompanyList));
        }

        [Theory]
        [InlineData(typeof(CSharp))]
        [InlineData(typeof(VB))]
        public void LooksUpGroupsByField(Type type)
        {
            Sample(type).LookupGroups("TBL_GROUP.NAME", OperatorEnum.Contains, "West");
            Assert.Equal("Act.UI.IGroupDetailView: groups Sales West", app.ViewStatus);
        }

        [Fact]
        public void LooksUpCompaniesByField()
        {
            Sample(typeof(CSharp)).LookupCompanies("TBL_COMPANY.NAME", OperatorEnum.NotEqualTo, "Acme Ltd");
            // NotEqualTo "Acme Ltd" leaves Blue River Foods as the only match among the two seeded
            // companies.
            Assert.Equal("Act.UI.ICompanyDetailView: companies Blue River Foods", app.ViewStatus);
        }

        [Theory]
        [InlineData(typeof(CSharp), "LookupGroup", "^Act.UI.IGroupDetailView: groups (Sales East|Sales West|Support)$")]
        [InlineData(typeof(VB), "LookupGroup", "^Act.UI.IGroupDetailView: groups (Sales East|Sales West|Support)$")]
        [InlineData(typeof(CSharp), "LookupGroupOpportunities", "^Act.UI.IOpportunityListView: opportunities of group (Sales East|Sales West|Support)$")]
        [InlineData(typeof(CSharp), "LookupCompany", "^Act.UI.ICompanyDetailView: companies (Acme Ltd|Blue River Foods)$")]
        [InlineData(typeof(CSharp), "LookupCompanyOpportunities", "^Act.UI.IOpportunityListView: opportunities of company (Acme Ltd|Blue River Foods)$")]
        public void LooksUpOneRandomRecord(Type type, string action, string shown)
        {
            // The method is chosen by name from each data row and invoked with null arguments, so
            // every listed action must be a public method with no parameters.
            type.GetMethod(action).Invoke(Sample(type), null);
            Assert.Matches(shown, app.ViewStatus);
        }

        [Theory]
        [InlineData(typeof(CSharp), "LookupGroup", "There are no Groups in the current database.")]
        [InlineData(typeof(VB), "LookupGroup", "There are no Groups in the current database")]
        [InlineData(typeof(CSharp), "LookupGroupOpportunities", "There are no Groups in the current database.")]
        [InlineData(typeof(CSharp), "LookupCompany", "There are no companies in the current database.")]
        [InlineData(typeof(CSharp), "LookupCompanyOpportunities", "There are no companies in the current database.")]
        [InlineData(typeof(CSharp), "ShowASpecificGroup", "There are no Groups in the current database.")]
        [InlineData(typeof(VB), "ShowASpecificGroup", "There are no Groups in the current database")]
        [InlineData(typeof(VB), "ShowASpecificCompany", "There are no Companies in the current database")]
        public void LookupOnDatabaseWithoutRecordsSaysSo(Type type, string action, string message)
        {
            // The only record is the logged-on user's contact, so logon still succeeds but no
            // groups or companies exist.
            ActApplication empty = Host.Start(records: "<contact TBL_CONTACT.FULLNAME='Sample User'/>");
            object sample = Sample(type, empty);
            // The expected text must match exactly, and it differs between the samples: the VB
            // messages have no final period.
            Assert.Equal(message, Host.Message(() => type.GetMethod(action).Invoke(sample, null)));
            // The view stays on the contact detail view, which shows that no view switch happens
            // when nothing is found.
            Assert.Equal("Act.UI.IContactDetailView", empty.CurrentViewName);
        }

        [Fact]
        public void ReportsViewChangesOnceBound()
        {
            var sample = new CSharp { ACTAPP = app };
            var results = new List<object>();
            sample.EventResult += results.Add;
            // EventBindViewChangedEvent is non-public, so it is invoked through reflection; the
            // subscription to results must happen before it runs.
            typeof(CSharp).GetMethod("EventBindViewChangedEvent", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(sample, null);

            sample.ShowGroupDetailView();
            // After one view switch, exactly one result arrives, and it is the new view's name.
            Assert.Equal(new object[] { "Act.UI.IGroupDetailView" }, results);
        }

        /// <summary>
        /// Records are compared through ToString, which the assertions above expect to give the
        /// record's name.
        /// </summary>
        private static IEnumerable<string> Names(IEnumerable<object> records) => records.Select(r => r.ToString());
    }
}
