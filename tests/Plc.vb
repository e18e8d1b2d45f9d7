Imports System.Diagnostics
Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the adapter stand-in (stubs/MpiPlc) behind a pseudo-terminal that socat links at a
''' /dev/ttyUSB path of its own, relays the bytes between them, and collects the write lines it prints.
''' </summary>
Public Class Plc
    Implements IDisposable

    Private Shared Number As Integer = 91
    Public ReadOnly Port As String
    Public ReadOnly Writes As New List(Of String)
    Private ReadOnly Socat, Stand As Process
    Private Started As Boolean
    ''' <summary>When set, the stand-in's next write answer is passed on cut after its first 10
    ''' bytes, a write reply that stalls.</summary>
    Public StallWrite As Boolean

    Public Sub New(ParamArray ByVal Seeds() As String)
        Port = "/dev/ttyUSB" & Number
        Number += 1
        File.Delete(Port)
        Dim Exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MpiPlc.exe")
        Socat = Start("socat", "-d -d PTY,link=" & Port & ",raw,echo=0 STDIO")
        Stand = Start("mono", String.Join(" ", {Exe}.Concat(Seeds)))
        AddHandler Socat.ErrorDataReceived, Sub(s, e) If e.Data IsNot Nothing AndAlso e.Data.Contains("starting data transfer loop") Then Started = True
        AddHandler Stand.ErrorDataReceived, Sub(s, e) If e.Data IsNot Nothing AndAlso e.Data.StartsWith("write ") Then SyncLock Writes : Writes.Add(e.Data) : End SyncLock
        Socat.BeginErrorReadLine()
        Stand.BeginErrorReadLine()
        Relay(Socat.StandardOutput.BaseStream, Stand.StandardInput.BaseStream, False)
        Relay(Stand.StandardOutput.BaseStream, Socat.StandardInput.BaseStream, True)
        ' socat notes when the pseudo-terminal is set up.
        Dim Limit As Date = Now.AddSeconds(5)
        Do Until Started OrElse Now > Limit
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Private Shared Function Start(ByVal File As String, ByVal Arguments As String) As Process
        Dim Info As New ProcessStartInfo(File, Arguments)
        Info.UseShellExecute = False
        Info.RedirectStandardInput = True
        Info.RedirectStandardOutput = True
        Info.RedirectStandardError = True
        Return Process.Start(Info)
    End Function

    ''' <summary>Passes on what Source gives. The stand-in writes each frame in one go and then waits
    ''' for the PC, so one read from it is one frame: a write answer ends 05 01 FF 10 03 BCC.</summary>
    Private Sub Relay(ByVal Source As Stream, ByVal Target As Stream, ByVal FromStand As Boolean)
        Dim Loop_ As New Threading.Thread(
            Sub()
                Dim Buffer(4095) As Byte
                Try
                    Do
                        Dim n As Integer = Source.Read(Buffer, 0, Buffer.Length)
                        If n <= 0 Then Return
                        If FromStand AndAlso StallWrite AndAlso n > 20 AndAlso Buffer(n - 6) = 5 AndAlso Buffer(n - 5) = 1 AndAlso Buffer(n - 4) = &HFF Then
                            n = 10
                            StallWrite = False
                        End If
                        Target.Write(Buffer, 0, n)
                        Target.Flush()
                    Loop
                Catch
                End Try
            End Sub)
        Loop_.IsBackground = True
        Loop_.Start()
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
        For Each Child As Process In {Stand, Socat}
            If Not Child.HasExited Then Child.Kill()
            Child.WaitForExit(2000)
        Next
        File.Delete(Port)
    End Sub
End Class
