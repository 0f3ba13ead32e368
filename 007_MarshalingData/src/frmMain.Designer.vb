Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents btnContact As System.Windows.Forms.Button
    Private lblContact As System.Windows.Forms.Label
    Private lblWarning As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.Container = Nothing

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.lblContact = New System.Windows.Forms.Label
        Me.btnContact = New System.Windows.Forms.Button
        Me.lblWarning = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblContact
        '
        Me.lblContact.Location = New System.Drawing.Point(0, 64)
        Me.lblContact.Name = "lblContact"
        Me.lblContact.Size = New System.Drawing.Size(296, 112)
        Me.lblContact.TabIndex = 4
        Me.lblContact.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnContact
        '
        Me.btnContact.Location = New System.Drawing.Point(64, 40)
        Me.btnContact.Name = "btnContact"
        Me.btnContact.Size = New System.Drawing.Size(168, 23)
        Me.btnContact.TabIndex = 3
        Me.btnContact.Text = "Get Contact FullName"
        '
        'lblWarning
        '
        Me.lblWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.Location = New System.Drawing.Point(0, 0)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(296, 32)
        Me.lblWarning.TabIndex = 5
        Me.lblWarning.Text = "Wait for ACT! to finish loading before connecting to the service."
        Me.lblWarning.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 173)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.lblContact)
        Me.Controls.Add(Me.btnContact)
        Me.Name = "frmMain"
        Me.Text = "Client"
        Me.ResumeLayout(False)

    End Sub

End Class
