Imports System

Imports Act
Imports Act.UI
Imports Act.UI.Core
Imports Act.Shared
Imports Act.Shared.Collections
Imports Act.Shared.ComponentModel
Imports Act.Framework
Imports Act.Framework.MutableEntities
Imports Act.Framework.Contacts

Public Class ContactNamePlugin
    Implements Act.UI.IPlugin

#Region " Constructor "

    Public Sub New()
    End Sub

#End Region

#Region " Members "
    ''' <summary>
    ''' Only set in OnLoad. Every other member reads it, so none of them can run before the host
    ''' calls OnLoad.
    ''' </summary>
    Private ActApp As ActApplication
#End Region


#Region " OnLoad "

    Public Sub OnLoad(ByVal App As Act.UI.ActApplication) Implements Act.UI.IPlugin.OnLoad
        ' Set a private ActApplication var for this plugin, as well as setup event handlers.

        ' Set the private ActApplication to the passed in ActApplication
        ActApp = App

        ' Setup the event handers.
        AddHandler ActApp.AfterLogon, AddressOf ActApp_AfterLogon
        ' These handlers run on every logon and log-off, so the Tools item is added and
        ' removed once per session.
        AddHandler ActApp.BeforeLogoff, AddressOf ActApp_BeforeLogoff

    End Sub

    Public Sub OnUnLoad() Implements Act.UI.IPlugin.OnUnLoad
        ' Clean up anything, in this plugin. This includes uninstalling any CommandBarItems.
    End Sub

#End Region


#Region " ActApp Event Handlers "

    Private Sub ActApp_AfterLogon(ByVal Sender As Object, ByVal e As EventArgs)
        ' What do we want to do once we are logged on?
        ' 1. Setup some menu items.
        ' Example urn: With this urn, make sure "Tools" is part of the urn, or the command will not work. 
        ' We can re-use an existing function or command, like this ".../Tools/EditLayoutCmd"
        ' Or we can create our own, by developing a public sub, in our plugin, and setting its urn like so:
        '       act-ui://com.act/application/menu/tools/Test
        ' This will add a 'Test' command, available within the 'Tools' menu in ACT! 

        AddMenuItem("act-ui://com.act/application/menu/tools/Test", "VB_App_Simple01", AddressOf Test01)

        ' 2. Setup our event handlers for the specific changes we wish to watch for
        AddHandler ActApp.ActFramework.Database.BeforeDatabaseLock, AddressOf ActApp_BeforeDatabaseLock

    End Sub

    ''' <summary>
    ''' This urn must match the one passed to AddMenuItem in ActApp_AfterLogon, or the menu item
    ''' stays after log-off.
    ''' </summary>
    Private Sub ActApp_BeforeLogoff(ByVal Sender As Object, ByVal e As EventArgs)
        ' Cleanup anything we placed, and any event handlers we setup.

        ' 1. Cleanup the menu items.
        RemoveMenuItem("act-ui://com.act/application/menu/tools/Test")
        ' 2. Cleanup the event handlers.
        RemoveHandler ActApp.ActFramework.Database.BeforeDatabaseLock, AddressOf ActApp_BeforeDatabaseLock

    End Sub


    ' Event Handlers for setting what we want to change.
    Public Sub ActApp_BeforeDatabaseLock(ByVal obj As Object, ByVal LockInfo As Act.Framework.Database.DatabaseLockInformation)
    End Sub

#End Region

#Region " Setup or Remove Menu Items "
    ''' <summary>
    ''' Creates a new menu item.
    ''' </summary>
    ''' <param name="urn">The resource name.</param>
    ''' <param name="MenuText">The text displayed for the menu item.</param>
    ''' <param name="Handler">The event handler that is called 
    ''' when the menu item is clicked i.e, the function we want to execute.</param>
    Public Sub AddMenuItem(ByVal urn As String, ByVal MenuText As String, ByVal Handler As CommandHandler)
        ' Removing an existing item first means a second logon in the same session does not
        ' add a second Test button or register the urn twice.
        If MenuItemExists(urn) Then RemoveMenuItem(urn)

        Dim parentControl As CommandBarControl
        Dim newControl As CommandBarButton

        parentControl = ActApp.Explorer.CommandBarCollection("Connected Menus").ControlCollection(GetParentControlURN(urn))
        newControl = New CommandBarButton(MenuText, MenuText, Nothing, urn, Nothing, Nothing)
        newControl.DisplayStyle = CommandBarControl.ItemDisplayStyle.DisplayText
        ' The button was created with the urn as its command id, so the handler is registered
        ' under that same urn for the click to reach Test01.
        ActApp.RegisterCommand(urn, Handler, RegisterType.System)
        parentControl.AddSubItem(newControl)
    End Sub

    ''' <summary>
    ''' Checks if a CommandBarItem with the specified ID exists.
    ''' </summary>
    ''' <param name="urn">The encoded ID of a CommandBarItem.</param>
    ''' <returns>Returns True if a CommandBarItem with the specified ID exists, False otherwise.</returns>
    Public Function MenuItemExists(ByVal urn As String) As Boolean
        ' A Nothing result from the lookup means no control with this urn exists under
        ' "Connected Menus".
        Return (Me.ActApp.Explorer.CommandBarCollection("Connected Menus").ControlCollection(urn) IsNot Nothing)
    End Function

    ''' <summary>
    ''' Gets the parent control urn of the passed control i.e. splits the string, stopping before the last delimiter "/"
    ''' </summary>
    ''' <param name="urn">a encoded id of a specified command.</param>
    Public Function GetParentControlURN(ByVal urn As String) As String
        Return urn.Substring(0, urn.LastIndexOf("/")) 'return the string up to the last "/"
    End Function


    ''' <summary>
    ''' Removes the CommandBarItem with the specified ID from the ACT user interface.
    ''' </summary>
    ''' <param name="urn">The encoded ID of a CommandBarItem.</param>
    Public Sub RemoveMenuItem(ByVal urn As String)
        ' Both the command registration and the menu control are removed, undoing the two
        ' steps AddMenuItem took.
        ActApp.RevokeCommand(urn)

        Dim oldControl As CommandBarControl = ActApp.Explorer.CommandBarCollection("Connected Menus").ControlCollection(urn)
        ActApp.Explorer.CommandBarCollection("Connected Menus").ControlCollection(GetParentControlURN(urn)).RemoveSubItem(oldControl)
    End Sub
#End Region

#Region " Manage Entities! "

    ''' <summary>
    ''' Test01 does some silly EM! That pops a box with a name. :-)
    ''' </summary>
    Public Sub Test01(ByVal Text As String)
        ' Get the name of the current contact, and show it in a message box:

        ' 1. Get the ActContact from the current state context.
        Dim CurrentContact As Act.Framework.Contacts.Contact
        CurrentContact = ActApp.ApplicationState.CurrentContact

        ' 2. Use the GetContactFieldDescriptor method, to get a ContactFieldDescrptor for the FullName field.
        Dim CFD_FullName As Act.Framework.Contacts.ContactFieldDescriptor
        CFD_FullName = ActApp.ActFramework.Contacts.GetContactFieldDescriptor("TBL_CONTACT.FULLNAME")

        ' 3. Let's get the value of the field, using the CFD just created for an ActContact.
        Dim ContactFullName As Object
        ContactFullName = CFD_FullName.GetValue(CurrentContact)

        ' 4. Check to see if the field is empty, else pop a messagebox.
        Try
            ' A field with no value comes back as Nothing, so ToString throws and the Catch
            ' shows the empty message. Any other exception here shows the same message.
            MessageBox.Show(ContactFullName.ToString())
        Catch 'Perhaps the field is empty? Pop a box anyway.
            MessageBox.Show("That field is empty.")
        End Try
    End Sub

#End Region


End Class
