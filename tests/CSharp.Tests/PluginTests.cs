/*
 * Loads plug-in assemblies into an ActApplication through act7.Program.LoadPlugins and checks the
 * UI they add. The tab plug-in must add exactly one tab, and only on the contact detail view, even
 * when a contact is shown twice. The simple sample must add a Tools item that reports the current
 * contact's name and is removed on logoff.
 */
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Act.UI;
using Xunit;

namespace Samples.Tests
{
    public class PluginTests
    {
        /// <summary>
        /// Single throws unless the window holds exactly one TabControl.
        /// </summary>
        private static TabControl.TabPageCollection Tabs(ActApplication app) => app.Window.Controls.OfType<TabControl>().Single().TabPages;

        [Fact]
        public void AddaTabAddsOneTabOnContactDetailViewOnly()
        {
            Host.Database();
            var app = new ActApplication();
            act7.Program.LoadPlugins(app, typeof(Add_a_Tab.CustomTabPlugin).Assembly.Location);
            // Logon goes through the framework rather than app.LogOn, unlike Host.Start.
            app.ActFramework.LogOn(null, Host.User, "");

            app.UIGroupManager.ShowDetailView();
            Assert.Empty(Tabs(app));

            app.UIContactManager.ShowContact(app.ActFramework.Contacts.GetMyRecord());
            // Showing a contact a second time must not add a second tab.
            app.UIContactManager.ShowContact(app.ActFramework.Contacts.GetMyRecord());
            TabPage tab = Tabs(app).Cast<TabPage>().Single();
            Assert.Equal("Custom Tab", tab.Text);
            Assert.Equal(Color.Honeydew, tab.BackColor);
            Assert.Equal(new[] { typeof(Label), typeof(TextBox) }, tab.Controls.Cast<Control>().Select(c => c.GetType()));
        }

        [Fact]
        public void SimpleSampleToolsItemShowsCurrentContactsNameUntilLogoff()
        {
            ActApplication app = Host.Start(typeof(CS_App_Simple01.SimpleSamplePlugin).Assembly);
            var tools = (ToolStripMenuItem)app.Window.MainMenuStrip.Items[0];
            ToolStripItem item = tools.DropDownItems.Cast<ToolStripItem>().Single();
            Assert.Equal("Simple Sample 01", item.Text);

            Assert.Equal(Host.User, Host.Message(item.PerformClick));
            // The third seeded contact has no full name, so the item reports a null value instead.
            app.UIContactManager.ShowContact(app.ActFramework.Contacts.GetContacts(null)[2]);
            Assert.Equal("oValue was null", Host.Message(item.PerformClick));

            app.LogOff();
            Assert.Empty(tools.DropDownItems);
            // Logoff removes the Tools menu entry and the command bar control as well.
            Assert.Null(app.Explorer.CommandBarCollection["Connected Menus"].ControlCollection["act-ui://com.act/application/menu/tools/Test"]);
        }
    }
}
