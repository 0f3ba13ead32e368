' Adds a beige tab with a label and text box to the contact detail view. OnLoad subscribes to view
' loads, each load calls Create_Custom_Tab, and the tab is added only while the contact detail
' view is current, after which a flag stops any further additions.
Imports System
Imports Act.UI
Imports Act.UI.Core
Imports Act.Framework
Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' A sample plugin that adds a new tab to the details view for contacts.
''' </summary>
Public Class CustomTabPlugin
    Implements IPlugin

    ''' <summary>
    ''' Set by OnLoad, which must run before Create_Custom_Tab dereferences it.
    ''' </summary>
    Private ActApp As ActApplication
    ''' <summary>
    ''' Set only after a successful add, so later view loads skip building.
    ''' </summary>
    Private TabCreate As Boolean = False

    Public Sub OnLoad(ByVal App As ActApplication) Implements IPlugin.OnLoad
        ActApp = App
        AddHandler ActApp.ViewLoaded, AddressOf ActApp_ViewLoaded
    End Sub

    Private Sub ActApp_ViewLoaded(ByVal Sender As Object, ByVal e As ViewEventArgs)
        Create_Custom_Tab()
    End Sub

    Public Sub OnUnLoad() Implements IPlugin.OnUnLoad

    End Sub

    Public Sub Create_Custom_Tab()

        If Not TabCreate Then
            Dim CustomTabPage As New TabPage
            Dim CustomTextBox As New TextBox
            Dim CustomLabel As New Label

            CustomTabPage.Text = "Custom Tab"
            CustomTabPage.BackColor = Color.Beige
            CustomLabel.Text = "Custom Label"
            CustomLabel.Location = New Point(8, 23)
            CustomLabel.Size = New Size(75, 30)
            CustomTextBox.Location = New Point(95, 21)
            CustomTextBox.Size = New Size(175, 30)

            CustomTabPage.Controls.Add(CustomLabel)
            CustomTabPage.Controls.Add(CustomTextBox)
            ' In any other view, the controls built above are discarded and the next view load
            ' retries.
            If ActApp.CurrentViewName = "Act.UI.IContactDetailView" Then
                ActApp.UILayoutDesignerManager.AddTabToCurrentLayout(CustomTabPage)
                TabCreate = True
            End If
        End If
    End Sub
End Class
