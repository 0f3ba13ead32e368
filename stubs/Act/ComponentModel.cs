// Stand-in for the host SDK's component model (Act.Framework.ComponentModel), not the SDK itself:
// what a layout control needs to bind to the contacts of a logged-on framework.
using System.ComponentModel;
using System.Drawing.Design;
using System.Linq;
using System.Windows.Forms;
using Act.Framework.Contacts;

namespace Act.Framework.ComponentModel
{
    public interface IContactListBoundControl
    {
        ContactListComponent ContactListComponent { get; set; }
    }

    public interface IContactFieldBoundControl
    {
        ContactListComponent ContactListComponent { get; set; }
        ContactFieldDescriptor ContactFieldDescriptor { get; set; }
    }

    public interface IUpdateableComponent
    {
        void UpdateValue();
    }

    public class ContactListComponent : Component
    {
        public delegate void ConnectedHandler();

        public event ConnectedHandler Connected;

        internal ActFramework Framework { get; private set; }

        public ContactList ContactList { get; private set; }

        /// <summary>The host's part: connects the component to a logged-on framework's contacts.</summary>
        public void Connect(ActFramework framework)
        {
            Framework = framework;
            ContactList = framework.Contacts.GetContacts(null);
            Connected?.Invoke();
        }
    }

    public class ContactFieldDescriptorEditor : UITypeEditor
    {
    }

    /// <summary>Lists the contact fields of the control's connected database; OK binds the one picked.</summary>
    public class ContactFieldDescriptorPickerForm : Form
    {
        public ContactFieldDescriptorPickerForm(IContactFieldBoundControl control)
        {
            ContactManager contacts = control.ContactListComponent.Framework.Contacts;
            var fields = new ListBox { Dock = DockStyle.Fill };
            fields.Items.AddRange(contacts.FieldNames.ToArray<object>());
            var ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            ok.Click += (sender, e) => control.ContactFieldDescriptor = contacts.GetContactFieldDescriptor((string)fields.SelectedItem);
            fields.SelectedIndexChanged += (sender, e) => ok.Enabled = fields.SelectedItem != null;
            ok.Enabled = false;
            Text = "Choose a contact field";
            AcceptButton = ok;
            Controls.Add(fields);
            Controls.Add(ok);
        }
    }
}
