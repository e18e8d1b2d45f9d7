Imports System.Diagnostics
Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the adapter stand-in (stubs/MpiPlc) behind a pseudo-terminal that socat links at a
''' /dev/ttyUSB path of its own, and collects the write lines it prints.
''' </summary>
Public Class Plc
    Implements IDisposable

    Private Shared Number As Integer = 91
    Public ReadOnly Port As String
    Public ReadOnly Writes As New List(Of String)
    Private ReadOnly Socat As Process
    Private Started As Boolean

    Public Sub New(ParamArray ByVal Seeds() As String)
        Port = "/dev/ttyUSB" & Number
        Number += 1
        File.Delete(Port)
        Dim Exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MpiPlc.exe")
        Dim Info As New ProcessStartInfo("socat", "-d -d PTY,link=" & Port & ",raw,echo=0 'EXEC:""mono " & String.Join(" ", {Exe}.Concat(Seeds)) & """'")
        Info.UseShellExecute = False
        Info.RedirectStandardError = True
        Socat = Process.Start(Info)
        AddHandler Socat.ErrorDataReceived, Sub(s, e)
                                                 If e.Data Is Nothing Then Return
                                                 If e.Data.Contains("starting data transfer loop") Then Started = True
                                                 If e.Data.StartsWith("write ") Then SyncLock Writes : Writes.Add(e.Data) : End SyncLock
                                             End Sub
        Socat.BeginErrorReadLine()
        ' socat notes when the pseudo-terminal is set up and the stand-in started.
        Dim Limit As Date = Now.AddSeconds(5)
        Do Until Started OrElse Now > Limit
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>The network node of a project on this stand-in's port, polled every PollTime ms.</summary>
    Public Function Network(Optional ByVal PollTime As Integer = 100) As String
        Return "Mpi Net.'0,19200," & Port & "," & PollTime & ",187500"
    End Function

    Public Function Has(ByVal Line As String) As Boolean
        SyncLock Writes
            Return Writes.Contains(Line)
        End SyncLock
    End Function

    ''' <summary>The stand-in stops answering.</summary>
    Public Sub Freeze()
        Process.Start("kill", "-STOP " & Socat.Id).WaitForExit()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", "-CONT " & Socat.Id).WaitForExit()
        If Not Socat.HasExited Then Socat.Kill()
        Socat.WaitForExit(2000)
        File.Delete(Port)
    End Sub
End Class
