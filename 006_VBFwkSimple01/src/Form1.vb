''' <summary>
''' Logs on to the database when the button is clicked, shows the full name from the current user's
''' own contact record, then logs off. One framework field is shared by the logon helper and the
''' click handler, so its contact calls work only between LogOn and LogOff.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private ActFwk As New Act.Framework.ActFramework

    Public Sub LoginToACTDatabase()
        Const DataBaseFile As String = "C:\Documents and Settings\demouser\My Documents\ACT\ACT for Windows 8\Databases\ACT8Demo.PAD"
        Const UserName As String = "Sample User"
        Const Password As String = ""

        ActFwk.LogOn(DataBaseFile, UserName, Password)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        LoginToACTDatabase()


        Dim fd As Act.Framework.Contacts.ContactFieldDescriptor
        Dim MyRecord As Act.Framework.Contacts.Contact
        Dim FullName As String
        MyRecord = ActFwk.Contacts.GetMyRecord
        ' Fields are found by their table-qualified name, and the descriptor then reads that field
        ' from any contact record.
        fd = ActFwk.Contacts.GetContactFieldDescriptor("TBL_CONTACT.FULLNAME", True)
        FullName = fd.GetValue(MyRecord).ToString
        MessageBox.Show(FullName)

        ActFwk.LogOff()
    End Sub
End Class
