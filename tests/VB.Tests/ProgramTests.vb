Imports System.IO

Public Class ProgramTests
    <Fact>
    Public Sub Form1ButtonShowsMyRecordsFullName()
        Host.Database("<contact TBL_CONTACT.FULLNAME='Mary Jones'/><contact TBL_CONTACT.FULLNAME='Sample User'/>")
        Using form As New VB_Fwk_Simple01.Form1()
            form.Show()
            Assert.Equal("Sample User", Host.Message(AddressOf CType(form.Controls("Button1"), Button).PerformClick))
        End Using
    End Sub

    ''' <summary>
    ''' Needs act7's output folder linked at /Program Files/ACT/ACT for Win 7, as the README's commands do; the
    ''' host that frmMain starts at its Windows path finds its files through MONO_IOMAP and MONO_PATH.
    ''' </summary>
    <Fact>
    Public Sub FrmMainReadsHostsCurrentContactOverRemoting()
        Host.Database("<contact TBL_CONTACT.FULLNAME='Remote User'/>")
        Environment.SetEnvironmentVariable("ACT_USER", "Remote User")
        Environment.SetEnvironmentVariable("ACT_PLUGINS", GetType(MarshalingData.Service).Assembly.Location)
        Environment.SetEnvironmentVariable("MONO_IOMAP", "all")
        Environment.SetEnvironmentVariable("MONO_PATH", "/Program Files/ACT/ACT for Win 7")
        Dim before As String() = Directory.GetDirectories("/proc")
        Dim form As New MarshalingData.frmMain()
        Dim deadline As Date = Now.AddSeconds(60)
        Dim hosts As List(Of String)
        Do ' The started process shows act7.exe in its command line once it has replaced the forked copy of this one.
            hosts = Directory.GetDirectories("/proc").Except(before).Where(Function(p) File.Exists(p & "/cmdline") AndAlso File.ReadAllText(p & "/cmdline").Contains("act7.exe")).ToList()
        Loop Until hosts.Any() OrElse Now > deadline
        Try
            Assert.NotEmpty(hosts)
            form.Show()
            Dim label As Control = form.Controls("lblContact")
            Do
                CType(form.Controls("btnContact"), Button).PerformClick()
                Threading.Thread.Sleep(500)
            Loop Until label.Text = "Remote User" OrElse Now > deadline
            Assert.Equal("Remote User", label.Text)
        Finally
            hosts.ForEach(Sub(p) Process.GetProcessById(CInt(Path.GetFileName(p))).Kill())
            form.Close()
        End Try
    End Sub
End Class
