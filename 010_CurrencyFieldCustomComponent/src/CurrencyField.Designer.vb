Partial Class CurrencyField
    Inherits System.Windows.Forms.TextBox

    Private Sub InitializeComponent()
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    End Sub

End Class
