// Stand-in for the host's UI side (Act.UI, Act.UI.Core), not the host itself: its state, its
// events and a plain window with the menus, a line naming the current view and what it shows, and
// the current layout's tab pages.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Act.Framework;
using Act.Framework.Companies;
using Act.Framework.Contacts;
using Act.Framework.Groups;
using Act.Framework.Lookups;
using Act.UI.Core;

namespace Act.UI
{
    public interface IPlugin
    {
        void OnLoad(ActApplication app);
        void OnUnLoad();
    }

    public delegate void ViewEventHandler(object sender, ViewEventArgs e);

    public class ViewEventArgs : EventArgs
    {
    }

    public delegate void CommandHandler(string urn);

    public enum RegisterType
    {
        System
    }

    public class ActApplication
    {
        internal const string ContactDetailView = "Act.UI.IContactDetailView";
        internal const string GroupDetailView = "Act.UI.IGroupDetailView";
        internal const string CompanyDetailView = "Act.UI.ICompanyDetailView";
        internal const string OpportunityListView = "Act.UI.IOpportunityListView";
        private readonly Dictionary<string, CommandHandler> commands = new Dictionary<string, CommandHandler>();
        private readonly Label line = new Label { Dock = DockStyle.Top };
        internal readonly TabControl Layout = new TabControl { Dock = DockStyle.Fill };

        public ActApplication()
        {
            var menus = new CommandBar(this, new CommandBarControl("Tools", "act-ui://com.act/application/menu/tools"));
            Explorer.CommandBarCollection.Add("Connected Menus", menus);
            UILayoutDesignerManager = new UILayoutDesignerManager(this);
            UIContactManager = new UIContactManager(this);
            UIGroupManager = new UIGroupManager(this);
            UICompanyManager = new UICompanyManager(this);
            UILookupManager = new UILookupManager(this);
            UIOpportunityManager = new UIOpportunityManager(this);
            Window = new Form { Text = "act7 (stand-in)", ClientSize = new Size(560, 320) };
            Window.Controls.AddRange(new Control[] { Layout, line, menus.Strip });
            Window.MainMenuStrip = menus.Strip;
        }

        public event EventHandler AfterLogon;
        public event EventHandler BeforeLogoff;
        public event ViewEventHandler ViewLoaded;
        public event ViewEventHandler CurrentViewChanged;

        public ActFramework ActFramework { get; } = new ActFramework();
        public string CurrentViewName { get; private set; }
        public ApplicationState ApplicationState { get; } = new ApplicationState();
        public Explorer Explorer { get; } = new Explorer();
        public UILayoutDesignerManager UILayoutDesignerManager { get; }
        public UIContactManager UIContactManager { get; }
        public UIGroupManager UIGroupManager { get; }
        public UICompanyManager UICompanyManager { get; }
        public UILookupManager UILookupManager { get; }
        public UIOpportunityManager UIOpportunityManager { get; }

        /// <summary>The host's window, which the host program shows.</summary>
        public Form Window { get; }

        /// <summary>The window's line: the current view and the record or list it shows.</summary>
        public string ViewStatus => line.Text;

        /// <summary>The host's logon: the database named by ACT_DATABASE, then My Record's contact detail view.</summary>
        public void LogOn(string userName)
        {
            ActFramework.LogOn(null, userName, "");
            AfterLogon?.Invoke(this, EventArgs.Empty);
            UIContactManager.ShowContact(ActFramework.Contacts.GetMyRecord());
        }

        public void LogOff()
        {
            BeforeLogoff?.Invoke(this, EventArgs.Empty);
            ActFramework.LogOff();
        }

        public void RegisterCommand(string urn, CommandHandler handler) => commands[urn] = handler;

        /// <summary>
        /// The RegisterType is ignored here, so the command is registered exactly as by the
        /// two-argument overload, replacing any handler already held for the same URN.
        /// </summary>
        public void RegisterCommand(string urn, CommandHandler handler, RegisterType type) => RegisterCommand(urn, handler);

        public void RevokeCommand(string urn) => commands.Remove(urn);

        internal void RunCommand(string urn)
        {
            if (commands.TryGetValue(urn, out CommandHandler handler))
                handler(urn);
        }

        internal void ShowView(string viewName, string shown)
        {
            CurrentViewName = viewName;
            line.Text = viewName + ": " + shown;
            var args = new ViewEventArgs();
            CurrentViewChanged?.Invoke(this, args);
            ViewLoaded?.Invoke(this, args);
        }
    }

    public class ApplicationState
    {
        public Contact CurrentContact { get; internal set; }
        public GroupList CurrentGroupList { get; set; }
        public CompanyList CurrentCompanyList { get; set; }
    }

    public class Explorer
    {
        public CommandBarCollection CommandBarCollection { get; } = new CommandBarCollection();
    }

    public class UILayoutDesignerManager
    {
        private readonly ActApplication app;

        internal UILayoutDesignerManager(ActApplication app) => this.app = app;

        public void AddTabToCurrentLayout(TabPage page) => app.Layout.TabPages.Add(page);
    }

    public class UIContactManager
    {
        private readonly ActApplication app;

        internal UIContactManager(ActApplication app) => this.app = app;

        public void ShowContact(Contact contact)
        {
            app.ApplicationState.CurrentContact = contact;
            app.ShowView(ActApplication.ContactDetailView, "contact " + contact);
        }
    }

    public class UIGroupManager
    {
        private readonly ActApplication app;

        internal UIGroupManager(ActApplication app) => this.app = app;

        /// <summary>Shows the current group list, or every group where there is none.</summary>
        public void ShowDetailView() => app.ShowView(ActApplication.GroupDetailView,
            "groups " + string.Join(", ", app.ApplicationState.CurrentGroupList ?? app.ActFramework.Groups.GetGroups(null)));

        public void ShowGroup(Group group) => app.ShowView(ActApplication.GroupDetailView, "group " + group);
    }

    public class UICompanyManager
    {
        private readonly ActApplication app;

        internal UICompanyManager(ActApplication app) => this.app = app;

        /// <summary>Shows the current company list, or every company where there is none.</summary>
        public void ShowDetailView() => app.ShowView(ActApplication.CompanyDetailView,
            "companies " + string.Join(", ", app.ApplicationState.CurrentCompanyList ?? app.ActFramework.Companies.GetCompanies(null)));

        public void ShowCompany(Company company) => app.ShowView(ActApplication.CompanyDetailView, "company " + company);
    }

    public class UILookupManager
    {
        private readonly ActApplication app;

        internal UILookupManager(ActApplication app) => this.app = app;

        public void LookupGroup(Group group) => LookupGroups(new GroupList(new[] { group }));

        public void LookupGroups(GroupList groups)
        {
            app.ApplicationState.CurrentGroupList = groups;
            app.UIGroupManager.ShowDetailView();
        }

        public void LookupGroupOpportunities(Group group) => app.UIOpportunityManager.ShowOpportunityView("group " + group);

        public void LookupCompany(Company company) => LookupCompanies(new CompanyList(new[] { company }));

        /// <summary>
        /// The replace flag is ignored here, so the lookup's companies always replace the current
        /// company list; in the SDK a false value adds them to the current lookup instead of
        /// replacing it.
        /// </summary>
        public void LookupCompanies(CompanyLookup lookup, bool replace) => LookupCompanies(lookup.GetCompanies(null));

        private void LookupCompanies(CompanyList companies)
        {
            app.ApplicationState.CurrentCompanyList = companies;
            app.UICompanyManager.ShowDetailView();
        }

        public void LookupCompanyOpportunities(Company company) => app.UIOpportunityManager.ShowOpportunityView("company " + company);
    }

    public class UIOpportunityManager
    {
        private readonly ActApplication app;

        internal UIOpportunityManager(ActApplication app) => this.app = app;

        /// <summary>Shows the opportunities of the record named, or all of them for null.</summary>
        public void ShowOpportunityView(string recordName) => app.ShowView(ActApplication.OpportunityListView, "opportunities of " + (recordName ?? "all records"));
    }
}

namespace Act.UI.Core
{
    public class CommandBarCollection : Dictionary<string, CommandBar>
    {
    }

    /// <summary>A menu bar of the window; its controls are found anywhere below it by URN.</summary>
    public class CommandBar
    {
        private readonly CommandBarControl[] menus;
        internal readonly MenuStrip Strip = new MenuStrip();

        internal CommandBar(ActApplication app, params CommandBarControl[] menus)
        {
            this.menus = menus;
            foreach (CommandBarControl menu in menus)
            {
                menu.App = app;
                Strip.Items.Add(menu.Item);
            }
        }

        public CommandBarControlCollection ControlCollection => new CommandBarControlCollection(menus);
    }

    public class CommandBarControlCollection
    {
        private readonly IEnumerable<CommandBarControl> controls;

        internal CommandBarControlCollection(IEnumerable<CommandBarControl> controls) => this.controls = controls;

        /// <summary>The control with this URN anywhere below, or null.</summary>
        public CommandBarControl this[string urn] =>
            controls.Select(c => c.Urn == urn ? c : c.SubItems[urn]).FirstOrDefault(c => c != null);
    }

    public class CommandBarControl
    {
        public enum ItemDisplayStyle
        {
            TextOnly,
            DisplayText
        }

        private readonly List<CommandBarControl> subItems = new List<CommandBarControl>();
        internal readonly ToolStripMenuItem Item;
        internal readonly string Urn;
        internal ActApplication App;

        internal CommandBarControl(string text, string urn)
        {
            Urn = urn;
            Item = new ToolStripMenuItem(text);
            // A click runs the command registered under the control's URN.
            Item.Click += (sender, e) => App?.RunCommand(Urn);
        }

        internal CommandBarControlCollection SubItems => new CommandBarControlCollection(subItems);

        /// <summary>Both styles show the text alone.</summary>
        public ItemDisplayStyle DisplayStyle { get; set; }

        public void AddSubItem(CommandBarControl item)
        {
            item.App = App;
            subItems.Add(item);
            Item.DropDownItems.Add(item.Item);
        }

        public void RemoveSubItem(CommandBarControl item)
        {
            subItems.Remove(item);
            Item.DropDownItems.Remove(item.Item);
        }
    }

    public class CommandBarButton : CommandBarControl
    {
        public CommandBarButton(string text, string toolTip, Image image, string urn, Image largeImage, object tag) : base(text, urn)
        {
            Item.ToolTipText = toolTip;
            Item.Image = image;
        }
    }
}
