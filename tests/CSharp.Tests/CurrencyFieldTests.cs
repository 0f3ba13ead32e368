/*
 * Places a CurrencyField on a Form, binds it to the TBL_CONTACT.CUST_Balance descriptor and to a
 * connected ContactListComponent, and checks its text, background colour and write-back as the
 * binding position moves. The seeded balances are 1234.5 for the first contact, -250 for the
 * second and none for the third. A last test puts the field on a design surface and answers the
 * field picker dialog.
 */
using System.ComponentModel.Design;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Act.Framework.ComponentModel;
using Act.UI;
using CustomComponent;
using Xunit;

namespace Samples.Tests
{
    /// <summary>The C# currency field in a form, bound to the contacts' balance (needs LANG=en_US.UTF-8).</summary>
    public class CurrencyFieldTests
    {
        private readonly ActApplication app = Host.Start();
        private readonly Form form = new Form();
        private readonly CurrencyField field = new CurrencyField();
        private readonly ContactListComponent list = new ContactListComponent();

        public CurrencyFieldTests()
        {
            // The field is added to the form first, so the form's BindingContext, which Position
            // reads, is the one the field binds through.
            form.Controls.Add(field);
            field.ContactFieldDescriptor = app.ActFramework.Contacts.GetContactFieldDescriptor("TBL_CONTACT.CUST_Balance");
            field.ContactListComponent = list;
            list.Connect(app.ActFramework);
        }

        /// <summary>
        /// Setting Position on this CurrencyManager moves the current contact that the field shows.
        /// </summary>
        private CurrencyManager Position => (CurrencyManager)form.BindingContext[list.ContactList];

        private object Balance(int contact) => field.ContactFieldDescriptor.GetValue(list.ContactList[contact]);

        [Fact]
        public void LoadsCurrentContactsValueAndFollowsPosition()
        {
            Assert.Equal("$1234.5", field.Text);
            Position.Position = 1;
            Assert.Equal("$-250", field.Text);
            Position.Position = 2;
            // The third seeded contact has no balance, so the field is empty; typing "x" then
            // shows "$0.00".
            Assert.Equal("", field.Text);
            field.Text = "x";
            Assert.Equal("$0.00", field.Text);
        }

        [Theory]
        [InlineData("-12", "$-12", "DeepPink")]
        [InlineData("12", "$12", "LightBlue")]
        [InlineData("0", "$0.00", "White")]
        [InlineData("$12x", "$1234.5", "LightBlue")]
        [InlineData("$12.", "$12.", "White")]
        public void FormatsAndColoursTypedAmount(string typed, string shown, string colour)
        {
            field.Text = typed;
            Assert.Equal(shown, field.Text);
            Assert.Equal(Color.FromName(colour), field.BackColor);
        }

        [Fact]
        public void UpdateValueWritesTypedAmountOnly()
        {
            field.UpdateValue();
            // With untouched text, UpdateValue writes the stored value back unchanged, as the
            // string "1234.5".
            Assert.Equal("1234.5", Balance(0));
            field.Text = "-12";
            field.UpdateValue();
            Assert.Equal("-12", Balance(0));
            field.Text = "";
            field.UpdateValue();
            // Typed "-12" is stored without the "$", and an empty field stores null.
            Assert.Null(Balance(0));
        }

        [Fact]
        public void DesignerBindsPickedField()
        {
            var surface = new DesignSurface(typeof(UserControl));
            var host = (IDesignerHost)surface.GetService(typeof(IDesignerHost));
            var placed = (CurrencyField)host.CreateComponent(typeof(CurrencyField));
            placed.ContactListComponent = list;
            placed.Parent = (Control)host.RootComponent;
            ((ControlDesigner)host.GetDesigner(placed)).OnSetComponentDefaults();
            var window = new Form();
            window.Controls.Add((Control)surface.View);
            // The callback returns null for every other open form, so only the picker is answered:
            // it selects the balance field in the picker's single ListBox and clicks its single
            // Button.
            Host.Answer(window.Show, picker =>
            {
                if (!(picker is ContactFieldDescriptorPickerForm))
                    return null;
                ListBox fields = picker.Controls.OfType<ListBox>().Single();
                fields.SelectedItem = "TBL_CONTACT.CUST_Balance";
                picker.Controls.OfType<Button>().Single().PerformClick();
                return picker;
            });
            Assert.Equal("TBL_CONTACT.CUST_Balance", placed.ContactFieldDescriptor.Name);
            surface.Dispose();
            window.Close();
        }
    }
}
