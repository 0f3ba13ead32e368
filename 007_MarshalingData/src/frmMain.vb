' Starts an external desktop program when the form is created. On the first button click, it
' connects to a local server over a TCP remoting channel and then shows the current contact's full
' name, or the error message if the call fails. The remote proxy is kept in a field, so it is only
' fetched while that field is Nothing.
Option Explicit On 

Imports System.ComponentModel
Imports System.Xml.XPath
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp

Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Dim actProcess As New System.Diagnostics.Process
        ' Process.Start throws if this fixed path is missing, so the form's constructor fails.
        actProcess.StartInfo.FileName = "C:\Program Files\ACT\ACT for Win 7\act7.exe"
        actProcess.Start()
    End Sub

    Private actService As Service

    Private Sub btnContact_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContact.Click
        Try
            If actService Is Nothing Then ConnectToServer()
            lblContact.Text = actService.CurrentActContactFullName
        Catch exc As Exception
            lblContact.Text = exc.Message
        End Try
    End Sub

    Private Sub ConnectToServer()
        ' register TCP channel
        Dim tcpChan As New TcpClientChannel   ' registering a port is optional
        ChannelServices.RegisterChannel(tcpChan)

        ' GetObject only builds a proxy. The server is first contacted when a member is read, so a
        ' missing server shows up as an exception in btnContact_Click.
        actService = Activator.GetObject(GetType(Service), _
        "tcp://localhost:9000/SimpleServer/Service")

        If actService Is Nothing Then
            lblContact.Text = "Server not found. ACT! may not be running"
            Exit Sub
        End If

    End Sub
End Class
