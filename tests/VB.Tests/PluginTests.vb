Imports System.Drawing
Imports Act.UI

''' <summary>
''' Each test builds its own ActApplication so that only the plug-in under test is loaded.
''' </summary>
Public Class PluginTests
    Private Shared Function Tabs(ByVal app As ActApplication) As TabControl.TabPageCollection
        Return app.Window.Controls.OfType(Of TabControl)().Single().TabPages
    End Function

    <Fact>
    Public Sub AddATabVBAddsOneTabOnContactDetailViewOnly()
        ' A bare host loads only the Add_A_Tab_VB assembly, then logs on through the framework
        ' directly instead of through Host.Start.
        Host.Database()
        Dim app As New ActApplication()
        act7.Program.LoadPlugins(app, GetType(Add_A_Tab_VB.CustomTabPlugin).Assembly.Location)
        app.ActFramework.LogOn(Nothing, Host.User, "")

        ' A group detail view must get no tab.
        app.UIGroupManager.ShowDetailView()
        Assert.Empty(Tabs(app))

        app.UIContactManager.ShowContact(app.ActFramework.Contacts.GetMyRecord())
        ' The contact is shown twice, yet exactly one tab is expected, so repeated showing must
        ' not add duplicates.
        app.UIContactManager.ShowContact(app.ActFramework.Contacts.GetMyRecord())
        Dim tab As TabPage = Tabs(app).Cast(Of TabPage)().Single()
        Assert.Equal("Custom Tab", tab.Text)
        Assert.Equal(Color.Beige, tab.BackColor)
        Assert.Equal("Custom Label", tab.Controls.OfType(Of Label)().Single().Text)
        Assert.Single(tab.Controls.OfType(Of TextBox)())
    End Sub

    <Fact>
    Public Sub VBAppSimpleToolsItemShowsCurrentContactsNameUntilLogoff()
        Dim app As ActApplication = Host.Start(GetType(VB_App_Simple01.ContactNamePlugin).Assembly)
        ' The first item of the main menu strip is taken as Tools; the plug-in must add exactly
        ' one entry there.
        Dim tools = CType(app.Window.MainMenuStrip.Items(0), ToolStripMenuItem)
        Dim item As ToolStripItem = tools.DropDownItems.Cast(Of ToolStripItem)().Single()
        Assert.Equal("VB_App_Simple01", item.Text)

        ' Message clicks the item, closes the message box it opens and returns its text: the
        ' current contact's name, which is the logged-on user's record.
        Assert.Equal(Host.User, Host.Message(AddressOf item.PerformClick))
        ' Index 2 is the third record, which has no name.
        app.UIContactManager.ShowContact(app.ActFramework.Contacts.GetContacts(Nothing)(2))
        Assert.Equal("That field is empty.", Host.Message(AddressOf item.PerformClick))

        ' After logoff, the menu entry and its command-bar control must both be gone.
        app.LogOff()
        Assert.Empty(tools.DropDownItems)
        Assert.Null(app.Explorer.CommandBarCollection("Connected Menus").ControlCollection("act-ui://com.act/application/menu/tools/Test"))
    End Sub
End Class
