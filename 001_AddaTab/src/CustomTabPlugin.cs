/*
 * Adds a "Custom Tab" page with a label and a text box to the Act contact detail layout. OnLoad
 * keeps the application object and hooks the logon, view-load and logoff events. Each view load
 * calls Create_Custom_Tab, which adds the page only while the current view is the contact detail
 * view. The shared tabCreated flag stops later view loads from adding a second tab. After logon, a
 * database lock handler is also attached.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Act.UI;
using Act.Framework;

namespace Add_a_Tab
{
    public class CustomTabPlugin : IPlugin
    {
        private ActApplication ActApp;
        /// <summary>
        /// Set to true only once the tab has really been added, so view loads of other views leave
        /// it false and later loads try again.
        /// </summary>
        private bool tabCreated = false;

        public CustomTabPlugin()
        {
        }

        public void OnLoad(ActApplication APP)
        {
            //store act app into a variable so that it can be used later on by anything from the plugin 
            ActApp = APP;

            APP.AfterLogon += new System.EventHandler(this.AfterLogon);
            APP.ViewLoaded += new Act.UI.ViewEventHandler(this.ViewLoaded);
            APP.BeforeLogoff += new System.EventHandler(this.BeforeLogoff);
        }

        public void OnUnLoad()
        {
        }

        private void AfterLogon(object Sender, EventArgs e)
        {
            //subscribe to the database lock event
            ActApp.ActFramework.Database.BeforeDatabaseLock += new Act.Framework.Database.DatabaseLockHandler(this.BeforeDatabaseLock);
        }

        private void ViewLoaded(object Sender, ViewEventArgs e)
        {
            // Runs on every view load; Create_Custom_Tab itself guards against adding the tab
            // twice.
            this.Create_Custom_Tab();
        }

        private void ActApp_CurrentViewChanged(object Sender, ViewEventArgs e)
        {
        }

        private void BeforeLogoff(object Sender, EventArgs e)
        {
        }

        public void BeforeDatabaseLock(object obj, Act.Framework.Database.DatabaseLockInformation LockInfo)
        {
        }

        public void Create_Custom_Tab()
        {
            if (tabCreated == false)
            {
                // The page and its controls are built on each call while tabCreated is false,
                // before the view check decides whether they are used.
                TabPage customTabPage = new TabPage();
                customTabPage.Text = "Custom Tab";

                Label customLabel = new Label();
                TextBox customTextBox = new TextBox();

                Font font = new Font("Tahoma", 8, FontStyle.Bold);

                customTabPage.BackColor = Color.Honeydew;

                // The label ends at x=83 (8 plus width 75), leaving a 12-pixel gap before the text
                // box that starts at x=95.
                customLabel.Location = new Point(8, 23);
                customLabel.Text = "label";
                customLabel.Size = new Size(75, 30);
                customLabel.Font = font;
                customLabel.Visible = true;

                customTextBox.Location = new Point(95, 21);
                customTextBox.Size = new Size(175, 30);
                customTextBox.Visible = true;

                customTabPage.Controls.Add(customLabel);
                customTabPage.Controls.Add(customTextBox);
                customTabPage.Focus();

                // The view name must match this string exactly; any other view leaves the tab
                // unadded and tabCreated false.
                if (this.ActApp.CurrentViewName == "Act.UI.IContactDetailView")
                {
                    this.ActApp.UILayoutDesignerManager.AddTabToCurrentLayout(customTabPage);

                    this.tabCreated = true;
                }
            }
        }
    }
}
