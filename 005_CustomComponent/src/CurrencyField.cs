/*
 * A text box that shows one decimal field of the current contact as a dollar amount, lets the user
 * edit it, and writes it back. Assigning ContactListComponent subscribes to its Connected event.
 * OnConnected then takes the list's CurrencyManager from the BindingContext and reloads the text
 * through ContactChanged whenever the position moves. Typing reformats and colours the text and
 * sets isDirty, and UpdateValue later parses the text into the field. The designer hides BackColor
 * and opens a field picker when the control's handle is first created.
 */
namespace CustomComponent
{
	using System;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;
	using System.Drawing;
	using System.Collections;
	using System.Drawing.Design;
	using Act.Shared.ComponentModel;
	using Act.Framework.Contacts;
	using Act.Framework.ComponentModel;

	/// <summary>
	/// Summary description for CurrencyField.
	/// </summary>
	[
	ToolboxItemFilter("Standard"),
		Tabable(true),
		CustomControl(true),
		Designer(typeof(CustomComponent.CurrencyFieldDesigner)),
		LayoutToolboxItemFriendlyName
	]
	public class CurrencyField : TextBox, IContactFieldBoundControl, IContactListBoundControl, IUpdateableComponent
	{
		private ContactListComponent List;
		/// <summary>
		/// Tracks the current contact; it is replaced on each Connected event.
		/// </summary>
		private System.Windows.Forms.CurrencyManager Manager;
		private ContactFieldDescriptor Field;
		/// <summary>
		/// Set by edits, cleared on load or after a successful write; UpdateValue writes only while
		/// it is true.
		/// </summary>
		private bool isDirty = false;
		/// <summary>
		/// Fallback used by GetDecimal when parsing fails, so an invalid keystroke reverts to the
		/// previous number.
		/// </summary>
		private decimal LastGoodValue = 0;
		public CurrencyField()
		{
			InitializeComponent();
			
			// The text handlers are attached only outside design mode, so the designer surface
			// never reformats.
			if (!this.DesignMode)
			{
				this.TextChanged += new System.EventHandler(this.CurrencyField_TextChanged);
				this.Leave += new System.EventHandler(this.CurrencyField_Leave);
				this.Enter += new System.EventHandler(CurrencyField_Enter);
			}
		}

		private void InitializeComponent()
		{
			this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
		}
		#region IContactListBoundControl Members

		public ContactListComponent ContactListComponent
		{
			get { return List; }
			// Moves the Connected subscription from the old list to the new one, so only one list
			// drives this control.
			set 
			{
				if (List != null)
					List.Connected -= new ContactListComponent.ConnectedHandler(this.OnConnected);
				List = value;
				if (List != null)
					List.Connected += new ContactListComponent.ConnectedHandler(this.OnConnected);
			}
		}
		#endregion
		#region IContactFieldBoundControl Members
		[
		DefaultValue(null),
		Category("Data"),
		Editor(typeof(ContactFieldDescriptorEditor),typeof(UITypeEditor)),
		MergableProperty(false)
		]
	
		public ContactFieldDescriptor ContactFieldDescriptor
		{
			get {return Field;}
			set {Field = value;}
		}
		#endregion
		#region IUpdateableComponent Members

		public void UpdateValue()
		{
			if (isDirty && Manager != null)
			{
				try
				{
					Contact C = Manager.Current as Contact;
					// A cleared box clears the field. A parse or write failure is swallowed and
					// isDirty stays true, so a later call tries again.
					this.Field.SetValue(C,this.Text == "" ? null : (object)Decimal.Parse(this.Text,System.Globalization.NumberStyles.Currency,System.Globalization.NumberFormatInfo.CurrentInfo));
					isDirty = false;
				}
				catch {}
			}
		}

		#endregion
		private void OnConnected()
		{
			// Needs a BindingContext to look up the manager, and any exception here is swallowed.
			if (List != null && this.BindingContext != null && !this.DesignMode)
            {
                try
                {
                    ContactList CL = List.ContactList;
                    if (CL != null)
                    {
                        // Unhooks the old manager first, or each reconnect would add another
                        // PositionChanged subscription.
                        if (Manager != null)
                            this.Manager.PositionChanged -= new System.EventHandler(this.ContactChanged);
                        Manager = this.BindingContext[CL] as System.Windows.Forms.CurrencyManager;
                        this.Manager.PositionChanged += new System.EventHandler(this.ContactChanged);
                        // Loads the current contact at once instead of waiting for the position to
                        // move.
                        ContactChanged(null,null);
                    }
                }
                catch {}
            }
		}
		private void ContactChanged(Object sender, System.EventArgs e) 
		{
			if(this.Manager.Count > 0 && this.Manager.Position > -1)
			{
				Contact C = Manager.Current as Contact;
				if (C != null)
				{
					// The stored value is converted to a string, parsed back with currency rules,
					// and prefixed with "$". A null value clears the box and resets LastGoodValue
					// to 0.
					if(Field.GetValue(C) != null)
						this.Text = "$" + Decimal.Parse(Field.GetValue(C).ToString(),System.Globalization.NumberStyles.Currency,System.Globalization.NumberFormatInfo.CurrentInfo).ToString();
					else
					{
						this.Text = null;
						LastGoodValue = 0;
					}
					// Setting Text above fires the TextChanged handler, which sets isDirty; this
					// resets it because the text now matches the stored value.
					isDirty = false;
				}
			}
		}
		private void CurrencyField_TextChanged(object sender, System.EventArgs e)
		{
            if (this.DesignMode) return;

			isDirty = true;
			base.BackColor = Color.White;

			// A bare "$" or "$-", or a trailing decimal point, is left alone so the user can go on
			// typing digits or a sign after it.
			if(this.Text != "$" && 
				this.Text != "$-" && 
				this.Text != "" && 
				this.Text != null &&
				!this.Text.EndsWith(System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator))
			{
				// A caret at the end stays at the end after the rewrite. Otherwise it moves one
				// place left of its old position, and a failed Select is ignored.
				int Location = this.SelectionStart;
				//If the text was appended to the end...
				if(Location == Text.Length) 
					Location = -1;
				// Detach this handler while the text is rewritten, or setting Text below would
				// re-enter it; the end of this block reattaches it.
				this.TextChanged -= new System.EventHandler(this.CurrencyField_TextChanged);
				decimal Value = GetDecimal();
				this.Text = Value.ToString("C");
				// For a nonzero value, SetColor replaces the formatted text. For example, 12
				// becomes "$12" on light blue and -5 becomes "$-5" on pink, while zero keeps the
				// "C" format.
				this.SetColor(Value);
				if(Location == -1)
					this.Select(Text.Length,0);
				else
				{
					try
					{
						this.Select(Location-1,0);
					}
					catch{}
				}
				this.TextChanged += new System.EventHandler(this.CurrencyField_TextChanged);
			}
		}
		private void CurrencyField_Enter(object sender, System.EventArgs e) 
		{
			// Adds a "$" prefix to an empty box without marking it dirty, because the handler is
			// detached.
			if(this.Text == "")
			{
				this.TextChanged -= new System.EventHandler(this.CurrencyField_TextChanged);
				this.Text = "$";
				this.TextChanged += new System.EventHandler(this.CurrencyField_TextChanged);
			}
		}
		private void CurrencyField_Leave(object sender, System.EventArgs e)
		{
			// A box left holding only "$" is emptied and marked dirty, so UpdateValue stores null.
			if(this.Text == "$")
			{
				this.TextChanged -= new System.EventHandler(this.CurrencyField_TextChanged);
				this.Text = "";
				this.TextChanged += new System.EventHandler(this.CurrencyField_TextChanged);
				isDirty = true;
			}
		}

		public override Color BackColor
		{
			get{return base.BackColor;}
			// Outside sets are ignored, so only the sign colouring in SetColor changes the colour.
			set{}
		}
		protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
		{
			// Clamps the size to at least 4×4; a requested width of 2 becomes 4.
			if (width < 4) width = 4;
			if (height < 4) height = 4;
			base.SetBoundsCore(x, y, width, height, specified);
		}

		private Decimal GetDecimal()
		{
			Decimal D = 0;
			if(this.Text == "$")
				this.Text = this.Text.Substring(1,this.Text.Length-1);
			try
			{
				D = Decimal.Parse(this.Text,System.Globalization.NumberStyles.Currency,System.Globalization.NumberFormatInfo.CurrentInfo);
				LastGoodValue = D;
			}
			catch
			{
				// For example, with LastGoodValue 12, typing "12a" yields 12 again.
				D = LastGoodValue;
			}
			return D;
		}

		private void SetColor(decimal Value)
		{
			if (Value < 0)
			{
				this.Text = "$" + Value.ToString();
				base.BackColor = Color.DeepPink;
			}
			else if(Value > 0)
			{
				this.Text = "$" + Value.ToString();
				base.BackColor = Color.LightBlue;
			}
		}
		public static string LayoutToolboxFriendlyName
		{
			get {return "Currency Field";}
		}

	}


	public class CurrencyFieldDesigner : ControlDesigner
	{
		public CurrencyFieldDesigner()
		{}
		/// <summary>
		/// Runs when a new instance is created in the designer and defers the field picker until
		/// the control has a handle.
		/// </summary>
		public override void OnSetComponentDefaults()
		{
			base.OnSetComponentDefaults();
			Control.HandleCreated += new System.EventHandler(this.SelectField);
		}

		protected override void PreFilterProperties(IDictionary properties) 
		{
			// Hides BackColor from the property grid, matching the ignored setter.
			properties.Remove("BackColor");
			base.PreFilterProperties(properties);
		}

		private void SelectField(object sender, System.EventArgs E)
		{
			// Unsubscribes first, so the picker appears only once per control.
			Control.HandleCreated -= new System.EventHandler(this.SelectField);
			IContactFieldBoundControl CFBC = Control as IContactFieldBoundControl;
			ContactFieldDescriptorPickerForm F = new ContactFieldDescriptorPickerForm(CFBC);
			if (F.ShowDialog() == System.Windows.Forms.DialogResult.OK)
			{
				IServiceProvider provider = Control.Site;
				IDesignerHost host = provider.GetService(typeof(IDesignerHost)) as IDesignerHost;
				IComponentChangeService changer = provider.GetService(typeof(IComponentChangeService)) as IComponentChangeService;
			}
			// The picker form is disposed whatever the dialog result.
			F.Dispose();
		}
	}
}
