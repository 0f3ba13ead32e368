// Stand-in for the host SDK's data side (Act.Framework), not the SDK itself: it works on an XML
// database file with one element per record (contact, group, company), each field an attribute.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using Act.Framework.Companies;
using Act.Framework.Contacts;
using Act.Framework.Groups;
using Act.Framework.Lookups;
using Act.Framework.MutableEntities;
using Act.Shared.Collections;

namespace Act.Framework
{
    public class ActFramework
    {
        private XDocument database;
        private string databaseFile;

        public ActFramework()
        {
            Contacts = new ContactManager(this);
            Groups = new GroupManager(this);
            Companies = new CompanyManager(this);
            Lookups = new LookupManager(this);
        }

        public ContactManager Contacts { get; }
        public GroupManager Groups { get; }
        public CompanyManager Companies { get; }
        public LookupManager Lookups { get; }
        public Act.Framework.Database.DatabaseManager Database { get; } = new Act.Framework.Database.DatabaseManager();
        internal string UserName { get; private set; }

        /// <summary>
        /// Opens the database file (ACT_DATABASE, when set, in place of the caller's path) for a
        /// user who has a contact record in it.
        /// </summary>
        public void LogOn(string databaseFile, string userName, string password)
        {
            databaseFile = Environment.GetEnvironmentVariable("ACT_DATABASE") ?? databaseFile;
            XDocument opened = XDocument.Load(databaseFile);
            // The password argument is never read here, so any user name that matches a contact's
            // full name logs on; the SDK's logon authenticates the user with the password.
            if (!opened.Root.Elements("contact").Any(c => (string)c.Attribute(ContactManager.FullNameField) == userName))
                throw new UnauthorizedAccessException("No contact record for user '" + userName + "' in " + databaseFile);
            database = opened;
            this.databaseFile = databaseFile;
            UserName = userName;
        }

        public void LogOff()
        {
            database = null;
            UserName = null;
        }

        internal List<T> Records<T>(string kind, Func<XElement, T> entity)
        {
            if (database == null)
                throw new InvalidOperationException("The framework is not logged on.");
            return database.Root.Elements(kind).Select(entity).ToList();
        }

        internal IEnumerable<string> FieldNames(string kind) => Records(kind, r => r)
            .SelectMany(r => r.Attributes()).Select(a => a.Name.LocalName).Where(n => n != "ID").Distinct();

        internal void Save() => database.Save(databaseFile);
    }
}

namespace Act.Framework.Database
{
    public delegate void DatabaseLockHandler(object sender, DatabaseLockInformation lockInfo);

    public class DatabaseLockInformation
    {
    }

    /// <summary>The stand-in never locks its database, so the event is never raised.</summary>
    public class DatabaseManager
    {
#pragma warning disable 67
        public event DatabaseLockHandler BeforeDatabaseLock;
#pragma warning restore 67
    }
}

namespace Act.Framework.MutableEntities
{
    /// <summary>A record of the database file; its attributes are its fields.</summary>
    public abstract class MutableEntity
    {
        internal readonly XElement Record;
        private readonly string nameField;

        internal MutableEntity(XElement record, string nameField)
        {
            Record = record;
            this.nameField = nameField;
        }

        public Guid ID => new Guid((string)Record.Attribute("ID"));

        public override string ToString() => (string)Record.Attribute(nameField);
    }

    public abstract class EntityFieldDescriptor
    {
        private readonly ActFramework framework;

        internal EntityFieldDescriptor(ActFramework framework, string name)
        {
            this.framework = framework;
            Name = name;
        }

        public string Name { get; }

        /// <summary>The field's text, or null where the record lacks the field.</summary>
        public object GetValue(MutableEntity entity) => (string)entity.Record.Attribute(Name);

        /// <summary>Writes the field to the record and saves the database file.</summary>
        public void SetValue(MutableEntity entity, object value)
        {
            entity.Record.SetAttributeValue(Name, value == null ? null : Convert.ToString(value, CultureInfo.InvariantCulture));
            framework.Save();
        }
    }
}

namespace Act.Framework.Contacts
{
    public class Contact : MutableEntity
    {
        internal Contact(XElement record) : base(record, ContactManager.FullNameField) { }

        public string FullName => ToString();
    }

    public class ContactList : EntityList<Contact>
    {
        internal ContactList(IList<Contact> contacts) : base(contacts) { }
    }

    public class ContactFieldDescriptor : EntityFieldDescriptor
    {
        internal ContactFieldDescriptor(ActFramework framework, string name) : base(framework, name) { }
    }

    public class ContactManager
    {
        internal const string FullNameField = "TBL_CONTACT.FULLNAME";
        private readonly ActFramework framework;

        internal ContactManager(ActFramework framework) => this.framework = framework;

        /// <summary>
        /// The sort criteria are ignored here and the contacts come back in the file's order; the
        /// SDK sorts the list by the criteria passed.
        /// </summary>
        public ContactList GetContacts(object sortCriteria) => new ContactList(framework.Records("contact", r => new Contact(r)));

        /// <summary>The contact whose full name is the logged-on user's.</summary>
        public Contact GetMyRecord() => GetContacts(null).First(c => c.FullName == framework.UserName);

        public ContactFieldDescriptor GetContactFieldDescriptor(string name) => new ContactFieldDescriptor(framework, name);

        /// <summary>
        /// The realName flag is ignored here, so the name is always taken as the record's attribute
        /// name, such as TBL_CONTACT.FULLNAME; in the SDK the flag says whether the name is a real
        /// column name or a display name.
        /// </summary>
        public ContactFieldDescriptor GetContactFieldDescriptor(string name, bool realName) => GetContactFieldDescriptor(name);

        internal IEnumerable<string> FieldNames => framework.FieldNames("contact");
    }
}

namespace Act.Framework.Groups
{
    public class Group : MutableEntity
    {
        internal Group(XElement record) : base(record, "TBL_GROUP.NAME") { }
    }

    public class GroupList : EntityList<Group>
    {
        internal GroupList(IList<Group> groups) : base(groups) { }
    }

    public class GroupFieldDescriptor : EntityFieldDescriptor
    {
        internal GroupFieldDescriptor(ActFramework framework, string name) : base(framework, name) { }
    }

    public class GroupManager
    {
        private readonly ActFramework framework;

        internal GroupManager(ActFramework framework) => this.framework = framework;

        /// <summary>
        /// As with contacts, the sort criteria are ignored and the groups keep the file's order.
        /// </summary>
        public GroupList GetGroups(object sortCriteria) => new GroupList(framework.Records("group", r => new Group(r)));

        /// <summary>
        /// The realName flag is ignored here, as in GetContactFieldDescriptor(string, bool).
        /// </summary>
        public GroupFieldDescriptor GetGroupFieldDescriptor(string name, bool realName) => new GroupFieldDescriptor(framework, name);
    }
}

namespace Act.Framework.Companies
{
    public class Company : MutableEntity
    {
        internal Company(XElement record) : base(record, "TBL_COMPANY.NAME") { }
    }

    public class CompanyList : EntityList<Company>
    {
        internal CompanyList(IList<Company> companies) : base(companies) { }
    }

    public class CompanyFieldDescriptor : EntityFieldDescriptor
    {
        internal CompanyFieldDescriptor(ActFramework framework, string name) : base(framework, name) { }
    }

    public class CompanyManager
    {
        private readonly ActFramework framework;

        internal CompanyManager(ActFramework framework) => this.framework = framework;

        public CompanyList GetCompanies(object sortCriteria) => new CompanyList(framework.Records("company", r => new Company(r)));

        /// <summary>
        /// The realName flag is ignored here too, and GetCompanies above likewise ignores its sort
        /// criteria.
        /// </summary>
        public CompanyFieldDescriptor GetCompanyFieldDescriptor(string name, bool realName) => new CompanyFieldDescriptor(framework, name);
    }
}

namespace Act.Framework.Lookups
{
    /// <summary>The operators that the stand-in's lookups apply, compared without case.</summary>
    public enum OperatorEnum
    {
        EqualTo,
        NotEqualTo,
        Contains,
        StartsWith
    }

    /// <summary>A lookup runs when its records are asked for.</summary>
    public class GroupLookup
    {
        private readonly Func<GroupList> run;

        internal GroupLookup(Func<GroupList> run) => this.run = run;

        public GroupList GetGroups(object sortCriteria) => run();
    }

    public class CompanyLookup
    {
        private readonly Func<CompanyList> run;

        internal CompanyLookup(Func<CompanyList> run) => this.run = run;

        public CompanyList GetCompanies(object sortCriteria) => run();
    }

    public class LookupManager
    {
        private readonly ActFramework framework;

        internal LookupManager(ActFramework framework) => this.framework = framework;

        public GroupLookup LookupGroupsReplace(string value, OperatorEnum op, GroupFieldDescriptor field) =>
            new GroupLookup(() => new GroupList(Matching(framework.Groups.GetGroups(null), value, op, field)));

        public CompanyLookup LookupCompaniesReplace(string value, OperatorEnum op, CompanyFieldDescriptor field) =>
            new CompanyLookup(() => new CompanyList(Matching(framework.Companies.GetCompanies(null), value, op, field)));

        private static List<T> Matching<T>(IEnumerable<T> records, string value, OperatorEnum op, EntityFieldDescriptor field) where T : MutableEntity =>
            records.Where(r => Matches((string)field.GetValue(r) ?? "", value, op)).ToList();

        private static bool Matches(string text, string value, OperatorEnum op)
        {
            switch (op)
            {
                case OperatorEnum.EqualTo: return string.Equals(text, value, StringComparison.OrdinalIgnoreCase);
                case OperatorEnum.NotEqualTo: return !string.Equals(text, value, StringComparison.OrdinalIgnoreCase);
                case OperatorEnum.Contains: return text.IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0;
                case OperatorEnum.StartsWith: return text.StartsWith(value, StringComparison.OrdinalIgnoreCase);
                default: throw new ArgumentOutOfRangeException(nameof(op));
            }
        }
    }
}
