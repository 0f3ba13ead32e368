Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms.Design
Imports Act.Framework.ComponentModel
Imports Act.UI
Imports Currency_Field.CustomComponent

''' <summary>The VB currency field in a form, bound to the contacts' balance (needs LANG=en_US.UTF-8).</summary>
Public Class CurrencyFieldTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets a fresh database from
    ''' Host.Start, with records in order: Sample User at 1234.5, Mary Jones at -250, and a contact
    ''' with no balance.
    ''' </summary>
    Private ReadOnly app As ActApplication = Host.Start()
    Private ReadOnly form As New Form()
    Private ReadOnly field As New CurrencyField()
    Private ReadOnly list As New ContactListComponent()

    ''' <summary>
    ''' The field sits on the form so that it uses the form's BindingContext, which the tests move
    ''' by Position to change the current contact.
    ''' </summary>
    Public Sub New()
        form.Controls.Add(field)
        field.ContactFieldDescriptor = app.ActFramework.Contacts.GetContactFieldDescriptor("TBL_CONTACT.CUST_Balance")
        field.ContactListComponent = list
        list.Connect(app.ActFramework)
    End Sub

    ''' <summary>
    ''' Reads the stored balance of the record at that index straight from the descriptor, bypassing
    ''' the field's text, so the tests can see exactly what UpdateValue wrote.
    ''' </summary>
    Private Function Balance(ByVal contact As Integer) As Object
        Return field.ContactFieldDescriptor.GetValue(list.ContactList(contact))
    End Function

    <Fact>
    Public Sub LoadsCurrentContactsValueAndFollowsPosition()
        ' The stored text is shown with a "$" prefix and no reformatting, so 1234.5 keeps one
        ' decimal place.
        Assert.Equal("$1234.5", field.Text)
        form.BindingContext(list.ContactList).Position = 1
        Assert.Equal("$-250", field.Text)
        form.BindingContext(list.ContactList).Position = 2
        ' A record with no balance shows empty text, but typing something unparsable there gives
        ' $0.00.
        Assert.Equal("", field.Text)
        field.Text = "x"
        Assert.Equal("$0.00", field.Text)
    End Sub

    ''' <summary>
    ''' Negative amounts are expected in DeepPink, positive ones in LightBlue, and zero in White;
    ''' "$12x" on the first record falls back to its stored 1234.5.
    ''' </summary>
    <Theory>
    <InlineData("-12", "$-12", "DeepPink")>
    <InlineData("12", "$12", "LightBlue")>
    <InlineData("0", "$0.00", "White")>
    <InlineData("$12x", "$1234.5", "LightBlue")>
    <InlineData("$12.", "$12.", "White")>
    Public Sub FormatsAndColoursTypedAmount(ByVal typed As String, ByVal shown As String, ByVal colour As String)
        field.Text = typed
        Assert.Equal(shown, field.Text)
        Assert.Equal(Color.FromName(colour), field.BackColor)
    End Sub

    <Fact>
    Public Sub UpdateValueWritesTypedAmountOnly()
        ' With untouched text, the stored value stays "1234.5" without the "$", and an empty field
        ' writes Nothing.
        field.UpdateValue()
        Assert.Equal("1234.5", Balance(0))
        field.Text = "-12"
        field.UpdateValue()
        Assert.Equal("-12", Balance(0))
        field.Text = ""
        field.UpdateValue()
        Assert.Null(Balance(0))
    End Sub

    <Fact>
    Public Sub DesignerBindsPickedField()
        ' The field is placed on a design surface as a designer would place it, and its designer
        ' is given defaults, so the descriptor should come from the picker dialog.
        Dim surface As New DesignSurface(GetType(UserControl))
        Dim designerHost = CType(surface.GetService(GetType(IDesignerHost)), IDesignerHost)
        Dim placed = CType(designerHost.CreateComponent(GetType(CurrencyField)), CurrencyField)
        placed.ContactListComponent = list
        placed.Parent = CType(designerHost.RootComponent, Control)
        CType(designerHost.GetDesigner(placed), ControlDesigner).OnSetComponentDefaults()
        Dim window As New Form()
        window.Controls.Add(CType(surface.View, Control))

        ' While window.Show runs, a timer checks the open forms every 100 ms, selects the balance
        ' field in the picker's only list box and clicks its only button.
        Host.Answer(AddressOf window.Show, Function(picker)
                                               If TypeOf picker IsNot ContactFieldDescriptorPickerForm Then Return Nothing
                                               picker.Controls.OfType(Of ListBox)().Single().SelectedItem = "TBL_CONTACT.CUST_Balance"
                                               picker.Controls.OfType(Of Button)().Single().PerformClick()
                                               Return picker
                                           End Function)
        Assert.Equal("TBL_CONTACT.CUST_Balance", placed.ContactFieldDescriptor.Name)
        surface.Dispose()
        window.Close()
    End Sub
End Class
