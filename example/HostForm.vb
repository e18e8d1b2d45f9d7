''' <summary>
''' An example host: a form holding one MpiServer, which loads the project file named on the
''' command line and prints each of the control's events as one line on standard output.
''' </summary>
Public Class HostForm
    Inherits Form

    Private WithEvents Server As New Global.MpiServer.MpiServer

    Public Sub New(ByVal ProjectFile As String)
        Text = "MpiServer example"
        ClientSize = New Size(700, 420)
        Server.Dock = DockStyle.Fill
        Controls.Add(Server)
        AddHandler Load, Sub() Server.LoadSettings_ = ProjectFile
    End Sub

    <STAThread()> _
    Public Shared Sub Main(ByVal args() As String)
        Application.Run(New HostForm(If(args.Length > 0, args(0), "")))
    End Sub

    Private Sub Server_Connected_(ByVal sender As Object, ByVal Status As Boolean) Handles Server.Connected_
        Console.WriteLine("Connected_ " & Status)
    End Sub

    Private Sub Server_ReadValue_(ByVal sender As Object, ByVal TagId As UInteger, ByVal Value As String) Handles Server.ReadValue_
        Console.WriteLine("ReadValue_ " & TagId & " " & Value)
    End Sub

    Private Sub Server_ReadErr_(ByVal sender As Object, ByVal TagId As UInteger) Handles Server.ReadErr_
        Console.WriteLine("ReadErr_ " & TagId)
    End Sub

    Private Sub Server_SetErr_(ByVal sender As Object, ByVal TagId As UInteger) Handles Server.SetErr_
        Console.WriteLine("SetErr_ " & TagId)
    End Sub

    Private Sub Server_TimeOut_(ByVal sender As Object) Handles Server.TimeOut_
        Console.WriteLine("TimeOut_")
    End Sub

    Private Sub Server_GenericErr_(ByVal sender As Object, ByVal Message As String) Handles Server.GenericErr_
        Console.WriteLine("GenericErr_ " & Message)
    End Sub

    Private Sub Server_GenericErr(ByVal sender As Object, ByVal Message As String) Handles Server.GenericErr
        Console.WriteLine("GenericErr " & Message)
    End Sub
End Class
