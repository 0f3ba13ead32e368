// Example host of the currency fields, 005's in C# and 010's in Visual Basic: logs on (ACT_DATABASE,
// ACT_USER) and shows both bound to the contact field named by the first argument, with the
// contact's name and Previous / Next; or, with "design", places each on a design surface, whose
// designer asks for the field to bind, and prints the field bound.
// Usage: CurrencyFields.exe FIELD | CurrencyFields.exe design
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Act.Framework;
using Act.Framework.ComponentModel;

internal static class Program
{
    [STAThread]
    private static void Main(string[] args)
    {
        var framework = new ActFramework();
        framework.LogOn(null, Environment.GetEnvironmentVariable("ACT_USER"), "");
        var list = new ContactListComponent();
        if (args[0] == "design")
        {
            list.Connect(framework);
            Design(typeof(CustomComponent.CurrencyField), list);
            Design(typeof(Currency_Field.CustomComponent.CurrencyField), list);
            return;
        }

        var fields = new Control[] { new CustomComponent.CurrencyField(), new Currency_Field.CustomComponent.CurrencyField() };
        var name = new Label { AutoSize = true };
        var previous = new Button { Text = "Previous" };
        var next = new Button { Text = "Next" };
        var panel = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown };
        panel.Controls.Add(name);
        panel.Controls.AddRange(fields);
        panel.Controls.AddRange(new Control[] { previous, next });
        var form = new Form { Text = "Currency fields: " + args[0] };
        form.Controls.Add(panel);
        foreach (IContactFieldBoundControl field in fields)
        {
            field.ContactFieldDescriptor = framework.Contacts.GetContactFieldDescriptor(args[0]);
            field.ContactListComponent = list;
        }
        list.Connect(framework);
        name.DataBindings.Add("Text", list.ContactList, "FullName");
        BindingManagerBase position = form.BindingContext[list.ContactList];
        previous.Click += (sender, e) => Move(fields, position, -1);
        next.Click += (sender, e) => Move(fields, position, 1);
        Application.Run(form);
        framework.LogOff();
    }

    private static void Move(Control[] fields, BindingManagerBase position, int by)
    {
        foreach (IUpdateableComponent field in fields)
            field.UpdateValue();
        position.Position += by;
    }

    private static void Design(Type control, ContactListComponent list)
    {
        var surface = new DesignSurface(typeof(UserControl));
        var host = (IDesignerHost)surface.GetService(typeof(IDesignerHost));
        var field = (IContactFieldBoundControl)host.CreateComponent(control);
        field.ContactListComponent = list;
        ((Control)field).Parent = (Control)host.RootComponent;
        // Mono's ControlDesigner.InitializeNewComponent is not implemented, so the host calls this itself.
        ((ControlDesigner)host.GetDesigner((IComponent)field)).OnSetComponentDefaults();
        var window = new Form { Text = "Design: " + control.FullName };
        window.Controls.Add((Control)surface.View);
        window.Show();
        Console.WriteLine(control.FullName + " bound to " + field.ContactFieldDescriptor?.Name);
        surface.Dispose();
        window.Close();
    }
}
