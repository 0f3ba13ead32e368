Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports Act.UI

' The tests share the host's process-wide state (ACT_DATABASE, open forms), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Host
    Public Const User As String = "Sample User"

    Public Const Records As String =
        "<contact TBL_CONTACT.FULLNAME='Sample User' TBL_CONTACT.CUST_Balance='1234.5'/>" &
        "<contact TBL_CONTACT.FULLNAME='Mary Jones' TBL_CONTACT.CUST_Balance='-250'/>" &
        "<contact/>"

    ''' <summary>Writes a database of these records, each given an ID, and names it in ACT_DATABASE.</summary>
    Public Sub Database(Optional ByVal recordsXml As String = Records)
        Dim db As XElement = XElement.Parse("<database>" & recordsXml & "</database>")
        For Each record As XElement In db.Elements()
            record.SetAttributeValue("ID", Guid.NewGuid())
        Next
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")
        db.Save(file)
        Environment.SetEnvironmentVariable("ACT_DATABASE", file)
    End Sub

    ''' <summary>A host as act7 starts it: the plug-ins of this assembly loaded, then logged on.</summary>
    Public Function Start(Optional ByVal plugins As Assembly = Nothing) As ActApplication
        Database()
        Dim app As New ActApplication()
        act7.Program.LoadPlugins(app, plugins?.Location)
        app.LogOn(User)
        Return app
    End Function

    ''' <summary>Runs the action and, from a timer while a dialog's loop runs, answers the first open form that answer takes.</summary>
    Public Function Answer(ByVal action As Action, ByVal answerForm As Func(Of Form, Object)) As Object
        Dim result As Object = Nothing
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub() result = If(result, Application.OpenForms.Cast(Of Form)().Select(answerForm).FirstOrDefault(Function(r) r IsNot Nothing))
            timer.Start()
            action()
        End Using
        Return result
    End Function

    ''' <summary>The text of the message box that the action shows, which is then closed; Nothing if none.</summary>
    Public Function Message(ByVal action As Action) As String
        Return CStr(Answer(action, Function(form)
                                       If form.GetType().Name <> "MessageBoxForm" Then Return Nothing
                                       form.Close()
                                       Return form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
                                   End Function))
    End Function
End Module
