''' <summary>
''' Asks the user to choose a contact field as soon as a newly placed control gets its handle. The
''' handler unhooks itself first, so the picker opens only once per control. The picker is given the
''' control as an IContactFieldBoundControl. On OK, the designer host and component change service
''' are read from the control's site, and the form is disposed whether or not the user confirmed.
''' BackColor is removed from the designer's properties, which matches the control ignoring any
''' assigned color.
''' </summary>
Public Class CurrencyFieldDesigner
    Inherits System.Windows.Forms.Design.ControlDesigner

    Public Sub New()
    End Sub

    Public Overrides Sub OnSetComponentDefaults()
        MyBase.OnSetComponentDefaults()
        AddHandler Control.HandleCreated, AddressOf Me.SelectField
    End Sub

    Protected Overrides Sub PreFilterProperties(ByVal properties As System.Collections.IDictionary)
        properties.Remove("BackColor")
        MyBase.PreFilterProperties(properties)
    End Sub

    Private Sub SelectField(ByVal sender As Object, ByVal E As System.EventArgs)
        RemoveHandler Control.HandleCreated, AddressOf Me.SelectField
        Dim BoundControl As Act.Framework.ComponentModel.IContactFieldBoundControl = CType(Control, Act.Framework.ComponentModel.IContactFieldBoundControl)
        Dim PickerForm As New Act.Framework.ComponentModel.ContactFieldDescriptorPickerForm(BoundControl)

        If PickerForm.ShowDialog() = DialogResult.OK Then
            Dim SourceChanger As System.ComponentModel.Design.IComponentChangeService
            Dim Host As System.ComponentModel.Design.IDesignerHost

            Dim SP As IServiceProvider = Control.Site
            Host = CType(SP.GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost)
            SourceChanger = CType(SP.GetService(GetType(System.ComponentModel.Design.IComponentChangeService)), System.ComponentModel.Design.IComponentChangeService)

        End If
        PickerForm.Dispose()
    End Sub

End Class
