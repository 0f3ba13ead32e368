' Binds a text control to one contact field and shows the current contact's value as currency.
' Setting ContactListComponent hooks the list's Connected event. OnConnected then takes the
' CurrencyManager for the contact list from the BindingContext and subscribes to PositionChanged,
' so ContactChanged reloads the text whenever the current contact moves. Typing reformats the
' text, tints the background by sign and sets isDirty. UpdateValue later parses the text and
' stores it in the field of the current contact.
Imports System.ComponentModel
Imports Act.Shared.ComponentModel

<Tabable(True), ToolboxItemFilter("Standard"), Designer(GetType(Currency_Field.CustomComponent.CurrencyFieldDesigner)), LayoutToolboxItemFriendlyName(), CustomControl(True)> _
Public Class CurrencyField
    Implements Act.Framework.ComponentModel.IContactFieldBoundControl
    Implements Act.Framework.ComponentModel.IUpdateableComponent

    Private List As Act.Framework.ComponentModel.ContactListComponent
    Private Manager As System.Windows.Forms.CurrencyManager
    Private Field As Act.Framework.Contacts.ContactFieldDescriptor
    ''' <summary>
    ''' Set by any text change and by clearing on Leave. Cleared after a successful write or a
    ''' reload. UpdateValue writes only while it is True.
    ''' </summary>
    Private isDirty As Boolean = False
    ''' <summary>
    ''' Last successfully parsed value. GetDecimal falls back to it when the text won't parse, so
    ''' invalid typing reverts to it. It is reset to 0 when the contact's field is empty.
    ''' </summary>
    Private LastGoodValue As Decimal = 0

#Region "Designer"

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' The editing handlers are attached only outside design mode.
        If Not DesignMode Then
            AddHandler TextChanged, AddressOf Me.CurrencyField_TextChanged
            AddHandler Leave, AddressOf Me.CurrencyField_Leave
            AddHandler Enter, AddressOf Me.CurrencyField_Enter
        End If

    End Sub

#End Region

#Region " IContactFieldBoundControl Interface "

    Public Property ContactListComponent() As Act.Framework.ComponentModel.ContactListComponent Implements Act.Framework.ComponentModel.IContactFieldBoundControl.ContactListComponent
        Get
            Return List
        End Get
        Set(ByVal Value As Act.Framework.ComponentModel.ContactListComponent)
            ' The handler is unhooked from the previous list first, so a list that was replaced no
            ' longer triggers OnConnected.
            If Not List Is Nothing Then
                RemoveHandler List.Connected, AddressOf Me.OnConnected
            End If
            List = Value
            If Not List Is Nothing Then
                AddHandler List.Connected, AddressOf Me.OnConnected
            End If
        End Set
    End Property

    Public Property ContactFieldDescriptor() As Act.Framework.Contacts.ContactFieldDescriptor Implements Act.Framework.ComponentModel.IContactFieldBoundControl.ContactFieldDescriptor
        Get
            Return Field
        End Get
        Set(ByVal Value As Act.Framework.Contacts.ContactFieldDescriptor)
            Field = Value
        End Set
    End Property

#End Region

#Region "IUpdateableComponent"

    Public Sub UpdateValue() Implements Act.Framework.ComponentModel.IUpdateableComponent.UpdateValue
        If isDirty Then
            If Not Manager Is Nothing Then
                Try
                Dim C As Act.Framework.Contacts.Contact
                C = CType(Manager.Current, Act.Framework.Contacts.Contact)
                ' Empty text clears the field. A parse failure is swallowed and leaves isDirty
                ' True, so the next UpdateValue tries again.
                Field.SetValue(C, If(Text = "", Nothing, CObj(Decimal.Parse(Text, System.Globalization.NumberStyles.Currency))))
                isDirty = False
                Catch
                End Try
            End If
        End If
    End Sub

#End Region

#Region " Binding Code "

    Private Sub OnConnected()
        If Not List Is Nothing And Not Me.BindingContext Is Nothing And Not DesignMode Then
            Try
                Dim L As Act.Framework.Contacts.ContactList = List.ContactList
                If Not L Is Nothing Then
                    ' Dropping the old PositionChanged handler before taking the manager again
                    ' keeps a single subscription when Connected fires more than once.
                    If Not Manager Is Nothing Then RemoveHandler Manager.PositionChanged, AddressOf Me.ContactChanged
                    Manager = CType(Me.BindingContext(L), System.Windows.Forms.CurrencyManager)
                    AddHandler Manager.PositionChanged, AddressOf Me.ContactChanged
                    ' Loads the current contact at once instead of waiting for the first position
                    ' change.
                    ContactChanged(Nothing, Nothing)
                End If
            Catch
            End Try
        End If
    End Sub

    Private Sub ContactChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' These checks guard Manager.Current. With an empty list or no position, the text is left
        ' as it is.
        If Manager.Count > 0 And Manager.Position > -1 Then
            Dim C As Act.Framework.Contacts.Contact
            C = CType(Manager.Current, Act.Framework.Contacts.Contact)
            If Not C Is Nothing Then
                If Not Field.GetValue(C) Is Nothing Then
                    ' The stored value goes through its string, is reparsed as currency and then
                    ' gets a "$" prefix. For example, a stored 12.5 becomes "$12.5" before the
                    ' TextChanged handler reformats it.
                    Me.Text = "$" & Decimal.Parse(Field.GetValue(C).ToString, System.Globalization.NumberStyles.Currency).ToString
                Else
                    Me.Text = Nothing
                    LastGoodValue = 0
                End If
                ' This is cleared last because setting Text above runs the TextChanged handler,
                ' which marks the field dirty.
                isDirty = False
            End If
        End If
    End Sub

#End Region

    Private Sub CurrencyField_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If DesignMode Then Exit Sub

        isDirty = True
        MyBase.BackColor = System.Drawing.Color.White
        ' A lone "$" or "$-", or a trailing decimal point, is left alone so a sign or the cents
        ' can be typed without being parsed away.
        If Not Text = "$" And Not Text = "$-" And Not Text = "" And Not Text = Nothing And Not Text.EndsWith(System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator) Then
            Dim Location As Integer = SelectionStart
            ' -1 records that the caret was at the end, so it can be put back at the new end after
            ' reformatting.
            If Location = Me.Text.Length Then Location = -1
            ' The handler is detached while the text is rewritten, so the assignments below don't
            ' re-enter it.
            RemoveHandler TextChanged, AddressOf Me.CurrencyField_TextChanged
            Dim D As Decimal = GetDecimal()
            ' A zero keeps this culture "C" format and the white background. SetColor replaces
            ' nonzero values: 5 becomes "$5" on LightBlue, and -3 becomes "$-3" on DeepPink.
            Me.Text = D.ToString("C")
            SetColor(D)
            If Location = -1 Then
                Me.Select(Me.Text.Length, 0)
            Else
                Try
                    ' The caret goes one place left of where it was. The Try covers a position
                    ' that Select rejects, such as -1 when the caret was at the start.
                    Me.Select(Location - 1, 0)
                Catch
                End Try
            End If
            AddHandler TextChanged, AddressOf Me.CurrencyField_TextChanged
        End If
    End Sub

    Private Sub CurrencyField_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' An empty field gets a "$" on entry with the handler detached, so entering alone neither
        ' reformats nor marks the field dirty.
        If Me.Text = "" Then
            RemoveHandler TextChanged, AddressOf Me.CurrencyField_TextChanged
            Text = "$"
            AddHandler TextChanged, AddressOf Me.CurrencyField_TextChanged
        End If
    End Sub

    Private Sub CurrencyField_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        ' If only the seeded "$" remains, it is cleared and marked dirty, so UpdateValue stores
        ' Nothing and clears the contact's field.
        If Me.Text = "$" Then
            RemoveHandler TextChanged, AddressOf Me.CurrencyField_TextChanged
            Text = ""
            AddHandler TextChanged, AddressOf Me.CurrencyField_TextChanged
            isDirty = True
        End If
    End Sub

    Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)
        ' Keeps the control at least 4 by 4 pixels however it is sized.
        If width < 4 Then width = 4
        If height < 4 Then height = 4
        MyBase.SetBoundsCore(x, y, width, height, specified)
    End Sub

    ''' <summary>
    ''' Assignments are ignored, so the color only follows the value through MyBase.BackColor in
    ''' this class.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)

        End Set
    End Property

    Private Function GetDecimal() As Decimal
        Dim ReturnValue As Decimal = 0
        ' Strips a lone "$" to an empty string, which then fails to parse and yields
        ' LastGoodValue.
        If Me.Text = "$" Then
            Me.Text = Me.Text.Substring(1, Me.Text.Length - 1)
        End If
        Try
            ReturnValue = Decimal.Parse(Text, System.Globalization.NumberStyles.Currency)
            LastGoodValue = ReturnValue
        Catch
            ReturnValue = LastGoodValue
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' A zero value leaves both the text and the color unchanged.
    ''' </summary>
    Private Sub SetColor(ByVal Value As Decimal)
        If Value < 0 Then
            Me.Text = "$" & Value.ToString()
            MyBase.BackColor = System.Drawing.Color.DeepPink
        ElseIf Value > 0 Then
            Me.Text = "$" & Value.ToString()
            MyBase.BackColor = System.Drawing.Color.LightBlue
        End If
    End Sub

    Public Shared ReadOnly Property LayoutToolboxFriendlyName() As String
        Get
            Return "Currency Field"
        End Get
    End Property

End Class
