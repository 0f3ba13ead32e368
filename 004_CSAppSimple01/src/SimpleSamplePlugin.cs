using System;
using Act.Framework;
using Act.Framework.Contacts;
using Act.UI;
using Act.UI.Core;
using System.Windows.Forms;

//Te name of your class must match the "PlugInClassName" Registry Key
namespace CS_App_Simple01
{
	/// <summary>
	/// The host creates this class by name and calls OnLoad before any logon event fires.
	/// </summary>
	public class SimpleSamplePlugin : IPlugin
	{
		private ActApplication ActApp;
		
		public SimpleSamplePlugin()
		{
			//Add your code to execute when the plug-in is instantiated here
		}
		
		/// <summary>
		/// Only stores the application and hooks logon events, because menu items and the database
		/// are reached through the session opened at logon.
		/// </summary>
		public void OnLoad(ActApplication APP)
		{
			//You should save the reference to the ActApplication object so you can use it in AfterLogon and BeforehLogoff
			ActApp = APP;
			
			//you can add an event listener on the AfterLogon or BeforeLogoff events
			//add them here through AddHandler
			APP.AfterLogon += AfterLogon;
			// BeforeLogoff takes the menu item away so it does not outlive the session that
			// registered its command.
			APP.BeforeLogoff += BeforeLogoff;
		}
		
		public void OnUnLoad()
		{
			//Add your code to execute when the plug-in is UnLoaded here
		}
		
		private void AfterLogon(object Sender, EventArgs e)
		{
			//Add your plug-in code here that runs after a suessful login event

            // Create new menu item -- Note:  We always want to call AddMenuItem with the URN as the first
            // parameter.
            AddMenuItem("act-ui://com.act/application/menu/tools/Test", "Simple Sample 01", new CommandHandler(Test01));

            // Attach to before database lock event for when you don't want the item around
            ActApp.ActFramework.Database.BeforeDatabaseLock += new Act.Framework.Database.DatabaseLockHandler(BeforeDatabaseLock);
		}
		
		private void BeforeLogoff(object Sender, EventArgs e)
		{
			//Add your plug-in code here that runs before a logoff event
            RemoveMenuItem("act-ui://com.act/application/menu/tools/Test");
            ActApp.ActFramework.Database.BeforeDatabaseLock -= new Act.Framework.Database.DatabaseLockHandler(BeforeDatabaseLock);
		}

        /// <summary>
        /// Subscribed on every logon and unsubscribed before every logoff.
        /// </summary>
        public void BeforeDatabaseLock(object obj, Act.Framework.Database.DatabaseLockInformation LockInfo)
        {
            // Add your plug-in code here that runs right before we lockdown the ACT! database.
        }

        // AddMenuItem - Add a menu item to the Tools Menu of the ACT! window.
        private void AddMenuItem(string urn, string MenuText, CommandHandler Handler)
        {
            // Test to see if you have already existing menu items and remove them if they exist.
            if (MenuItemExists(urn))
            {
                // Removing first keeps a repeated logon from adding a second button and
                // registering the URN twice.
                RemoveMenuItem(urn);
            }

            // Get a reference to the parent menu container
            CommandBarControl MenuContainer = ActApp.Explorer.CommandBarCollection["Connected Menus"].ControlCollection[GetParentControlURN(urn)];

            // Get a reference to the new menu item added (the fourth argument in this constructor equals the URN)
            CommandBarButton MenuButton = new CommandBarButton(MenuText, MenuText, null, urn, null, null);
            // TextOnly is set because the button is built with no image.
            MenuButton.DisplayStyle = CommandBarControl.ItemDisplayStyle.TextOnly;

            // Make sure the new button has a event associated with it
            // Note: If you are getting a binary incompatibility error, then remove the existig reference to the 
            // Act.UI API and readd the reference.
            ActApp.RegisterCommand(urn, Handler);

            // Add the new custom MenuItem to the Tools Menu
            MenuContainer.AddSubItem(MenuButton);
        }

        private Boolean MenuItemExists(string urn)
        {
            // The indexer yields null when no control with this URN is registered, so a null
            // result means the item is absent.
            return (ActApp.Explorer.CommandBarCollection["Connected Menus"].ControlCollection[urn] != null);
        }

        private string GetParentControlURN(string urn)
        {
            // Strip the last value off the string up to the last "/"
            return urn.Substring(0, urn.LastIndexOf("/"));
        }

        /// <summary>
        /// Revokes the command before detaching the button, so the URN has no handler once it
        /// leaves the menu. The parent is found again from the URN, so the urn must be the one
        /// passed to AddMenuItem.
        /// </summary>
        private void RemoveMenuItem(string urn)
        {
            // Remove registered event
            ActApp.RevokeCommand(urn);

            // Get a reference to the menu item by its URN
            CommandBarControl MenuButton = ActApp.Explorer.CommandBarCollection["Connected Menus"].ControlCollection[urn];

            // Removed the custom "MenuItem" from the Memu container.
            ActApp.Explorer.CommandBarCollection["Connected Menus"].ControlCollection[GetParentControlURN(urn)].RemoveSubItem(MenuButton);
        }

        // For testing purposes, when you click on the "Simple Sample 01" Menu item in the Tools menu, 
        // this function gets called.
        private void Test01(string sDummy)
        {
            // A sample shows how to get a field's descriptor and the value for the current contact

            // First get a Contact object representing the current contact
            Contact oContact = ActApp.ApplicationState.CurrentContact;

            // Now acquire the ContactFieldDescriptor object, for example for Fullname
            ContactFieldDescriptor oFullname = ActApp.ActFramework.Contacts.GetContactFieldDescriptor("TBL_CONTACT.FULLNAME");

            // Use the ContactFieldDescriptor with the Contact object to get the current value
            object oValue = oFullname.GetValue(oContact);

            // Just an example of how to show it
            if (oValue != null)
                MessageBox.Show(oValue.ToString());
            else
                MessageBox.Show("oValue was null");
        }
	}
}
