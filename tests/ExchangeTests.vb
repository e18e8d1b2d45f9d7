''' <summary>
''' Connect, cyclic reading, writing, disconnect and time-out through the adapter stand-in, with
''' the control joined as a host joins it and its timers pumped.
''' </summary>
Public Class ExchangeTests

    Private Const G1 As String = "Group 1'Cycle 1"
    Private Const G2 As String = "Group 2'Cycle 3"

    Private Shared Sub Connected(ByVal H As Host)
        Assert.True(H.Pump(8000, Function() H.Has("Connected_ True")), String.Join("|", H.Events))
        Assert.False(H.Server.Connect.Enabled)
        Assert.True(H.Server.DisConnect.Enabled)
        Assert.True(H.Server.SerialPort1.IsOpen)
    End Sub

    Private Shared Sub Disconnected(ByVal H As Host)
        Assert.True(H.Pump(3000, Function() H.Has("Connected_ False")), String.Join("|", H.Events))
        Assert.DoesNotContain("TimeOut_", H.Events)
        Assert.True(H.Server.Connect.Enabled)
        Assert.False(H.Server.DisConnect.Enabled)
        Assert.False(H.Server.SerialPort1.IsOpen)
        Assert.False(H.Server.Connect_)
    End Sub

    <Fact>
    Public Sub ConnectAndDisconnectByToolbarAndByConnect_()
        Using P As New Plc("DB1:0=04D2"), H As New Host
            H.Load(P.Network, {G1}, Host.Tag(G1, "DB1.DBW 0", "Speed", "Usigned int16"))
            H.Server.Connect.PerformClick()
            Connected(H)
            Assert.True(H.Pump(3000, Function() H.Has("ReadValue_ 0 1234")))
            H.Server.DisConnect.PerformClick()
            Disconnected(H)

            H.Events.Clear()
            H.Server.Connect_ = True
            Connected(H)
            Assert.True(H.Server.Connect_)
            H.Server.Connect_ = False
            Disconnected(H)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectRefusesEmptyListWrongRowAndClosedPort()
        Using H As New Host
            H.Load("Mpi Net.'0,19200,/dev/ttyUSB89,100,187500", {G1})
            H.Server.Connect_ = True
            Assert.Equal({"GenericErr Tag list empty! First of all creating Tag."}, H.Events.ToArray())

            H.Events.Clear()
            H.Load("Mpi Net.'0,19200,/dev/ttyUSB89,100,187500", {G1}, Host.Tag(G1, "MW 10", "Speed", "Usigned int16"), Host.Tag(G1, "MX 3", "Bad", "Usigned int16"))
            H.Server.Connect_ = True
            Assert.Equal({"GenericErr Tag table found error!"}, H.Events.ToArray())
            Assert.True(H.Server.Connect.Enabled)

            H.Events.Clear()
            H.Load("Mpi Net.'0,19200,/dev/ttyUSB89,100,187500", {G1}, Host.Tag(G1, "MW 10", "Speed", "Usigned int16"))
            H.Server.Connect.PerformClick()
            Assert.Contains("GenericErr Serial port error!", H.Events)
            Assert.Equal(Color.Salmon, H.Server.TreeView1.Nodes(0).BackColor)
            Assert.Equal({"Mpi Net.'0"}, CType(H.Server.PlcErrorList_(), String()))
            Assert.True(H.Server.Connect.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub CyclicReadingDecodesEveryTypeInEveryArea()
        Using P As New Plc("DB1:0=04D24120000005232150059707C002B32C952EE00000FFFFFFFE10850050",
                           "M:0=05C8 M:10=A100 I:0=FF38 Q:0=10"),
              H As New Host
            H.Load(P.Network(20), {G1, G2},
                   Host.Tag(G1, "DB1.DBW 0", "UInt16", "Usigned int16"),
                   Host.Tag(G1, "DB1.DBD 2", "Float", "Floatpoint"),
                   Host.Tag(G1, "DB1.DBW 6", "Count", "Counter"),
                   Host.Tag(G1, "DB1.DBW 8", "S5", "Simatic Time"),
                   Host.Tag(G1, "DB1.DBD 10", "Duration", "Time"),
                   Host.Tag(G1, "DB1.DBD 14", "Clock", "Time Of Day"),
                   Host.Tag(G1, "DB1.DBW 18", "Day", "Date"),
                   Host.Tag(G1, "DB1.DBD 22", "Int32", "Signed int32"),
                   Host.Tag(G1, "DB1.DBB 26", "Sixteen", "Usigned int8"),
                   Host.Tag(G1, "DB1.DBB 27", "Int8", "Signed int8"),
                   Host.Tag(G2, "M 0.0", "Run", "Boolean"),
                   Host.Tag(G2, "M 0.1", "Stop", "Boolean"),
                   Host.Tag(G2, "M 0.2", "Ready", "Boolean"),
                   Host.Tag(G2, "MB 1", "Small", "Signed int8"),
                   Host.Tag(G2, "MW 10", "NotBcd", "Counter"),
                   Host.Tag(G2, "IW 0", "Input", "Signed int16"),
                   Host.Tag(G2, "QB 0", "Output", "Usigned int8"),
                   Host.Tag(G2, "DB1.DBW 28", "S5Fine", "Simatic Time"))
            H.Server.Connect_ = True
            Connected(H)
            Dim Expected() As String = {"0 1234", "1 10", "2 523", "3 0:2:30.0", "4 1:2:3:4.0", "5 12:34:56.789",
                                        "6 11/9/2022", "7 -2", "8 16", "9 -123", "10 True", "11 False", "12 True",
                                        "13 -56", "15 -200", "16 16", "17 0:0:0.500"}
            Assert.True(H.Pump(8000, Function() Expected.All(Function(v) H.Has("ReadValue_ " & v)) And H.Has("ReadErr_ 14")), String.Join("|", H.Events))
            Assert.Equal("1234", H.Server.DataGridView1.Rows(0).Cells(3).Value)
            Assert.Equal("-123", H.Server.DataGridView1.Rows(9).Cells(3).Value)
            Assert.Equal(Color.Salmon, H.Server.DataGridView1.Rows(14).DefaultCellStyle.BackColor)
            Assert.DoesNotContain(H.Events, Function(e) e.StartsWith("ReadValue_ 14 "))
            Dim Good As Integer = H.Server.GoodCount.Text
            Assert.True(H.Pump(3000, Function() CInt(H.Server.GoodCount.Text) > Good + 5))
        End Using
    End Sub

    <Fact>
    Public Sub GroupEnable_FalseStopsTheGroupBeingRead()
        Using P As New Plc("DB1:0=04D2 M:0=07"), H As New Host
            H.Load(P.Network(20), {G1, "Group 2'Cycle 1"}, Host.Tag(G1, "DB1.DBW 0", "Speed", "Usigned int16"), Host.Tag("Group 2'Cycle 1", "MB 0", "Flags", "Usigned int8"))
            H.Server.Connect_ = True
            H.Server.GroupEnable_("Group 2") = False
            Connected(H)
            Assert.True(H.Pump(3000, Function() CInt(H.Server.GoodCount.Text) > 10))
            Assert.Equal({"Connected_ True", "ReadValue_ 0 1234"}, H.Events.ToArray())
            Assert.False(H.Server.GroupEnable_("Group 2"))

            H.Server.GroupEnable_("Group 2") = True
            Assert.True(H.Pump(3000, Function() H.Has("ReadValue_ 1 7")))
        End Using
    End Sub

    <Fact>
    Public Sub WritesOfEveryTypeReachThePlcAndReadBack()
        Dim Rows(,) As String = {
            {"DB1.DBB 0", "Usigned int8", "200", "write DB1:0=C8", "200"},
            {"DB1.DBB 1", "Signed int8", "-5", "write DB1:1=FB", "-5"},
            {"DB1.DBW 2", "Usigned int16", "4112", "write DB1:2=1010", "4112"},
            {"DB1.DBW 4", "Signed int16", "-2", "write DB1:4=FFFE", "-2"},
            {"DB1.DBD 6", "Usigned int32", "4000000000", "write DB1:6=EE6B2800", "4000000000"},
            {"DB1.DBD 10", "Signed int32", "-100000", "write DB1:10=FFFE7960", "-100000"},
            {"DB1.DBD 14", "Floatpoint", "2.5", "write DB1:14=40200000", "2.5"},
            {"DB1.DBW 18", "Counter", "523", "write DB1:18=0523", "523"},
            {"DB1.DBW 20", "Simatic Time", "0:2:30", "write DB1:20=2150", "0:2:30.0"},
            {"DB1.DBW 34", "Simatic Time", "0:0:0.5", "write DB1:34=0050", "0:0:0.500"},
            {"DB1.DBD 22", "Time", "1:2:3:4.5", "write DB1:22=059707C5", "1:2:3:4.5"},
            {"DB1.DBD 26", "Time Of Day", "12:34:56.789", "write DB1:26=02B32C95", "12:34:56.789"},
            {"DB1.DBW 30", "Date", "11/9/2022", "write DB1:30=2EE0", "11/9/2022"},
            {"M 0.3", "Boolean", "1", "write M:0.3=1", "True"}}
        Dim Tags As New List(Of String)
        For i As Integer = 0 To Rows.GetLength(0) - 1
            Tags.Add(Host.Tag(G1, Rows(i, 0), "Tag" & i, Rows(i, 1)))
        Next
        Using P As New Plc(), H As New Host
            H.Load(P.Network(20), {G1}, Tags.ToArray())
            H.Server.Connect_ = True
            Connected(H)
            Assert.True(H.Pump(3000, Function() CInt(H.Server.GoodCount.Text) > 3))
            For i As Integer = 0 To Rows.GetLength(0) - 1
                H.Server.Value_(i) = Rows(i, 2)
            Next
            For i As Integer = 0 To Rows.GetLength(0) - 1
                Dim Row As Integer = i
                Assert.True(H.Pump(5000, Function() P.Has(Rows(Row, 3)) And H.Has("ReadValue_ " & Row & " " & Rows(Row, 4))), Rows(Row, 1) & ": " & String.Join("|", P.Writes) & " / " & String.Join("|", H.Events))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub EveryWriteLandsWhileTheQueueWalksToItsLastSlotAndWraps()
        ' Three tags have 104 write slots. Each tag is written again once its last write has landed,
        ' while that slot is still in hand, so the queue walks to its last slot, then on from slot 0.
        Using P As New Plc(), H As New Host, Port As New Timer With {.Interval = 5}
            H.Load(P.Network(20), {G1}, Host.Tag(G1, "DB1.DBW 0", "A", "Usigned int16"), Host.Tag(G1, "DB1.DBW 2", "B", "Usigned int16"), Host.Tag(G1, "DB1.DBW 4", "C", "Usigned int16"))
            ' The queue never empties, so no idle gap re-arms the time-out: the port's DataReceived,
            ' which Mono never raises, is raised here whenever bytes wait.
            AddHandler Port.Tick, Sub() If H.Server.SerialPort1.IsOpen AndAlso H.Server.SerialPort1.BytesToRead > 0 Then H.Invoke("SerialPort1_DataReceived", H.Server.SerialPort1, Nothing)
            Port.Start()
            H.Server.Connect_ = True
            Connected(H)
            For n As Integer = 0 To 110
                Dim Landed As Integer = n - 2
                Assert.True(H.Pump(3000, Function() P.Writes.Count >= Landed), n & ": " & String.Join("|", P.Writes))
                H.Server.Value_(n Mod 3) = n + 1
            Next
            Assert.True(H.Pump(3000, Function() P.Has("write DB1:4=006F") And P.Writes.Count = 111), String.Join("|", P.Writes))
        End Using
    End Sub

    <Fact>
    Public Sub WriteValueTypedIntoTheGroupGridReachesThePlc()
        Using P As New Plc("DB1:0=0001"), H As New Host
            H.Load(P.Network(20), {G1}, Host.Tag(G1, "DB1.DBW 0", "Speed", "Usigned int16"))
            H.Server.Connect_ = True
            Connected(H)
            H.Click(H.Server.TreeView1.Nodes(0).Nodes(0).Nodes(0), MouseButtons.Left)
            Dim Grid As DataGridView = H.Server.DataGridView1
            Assert.Equal(1, Grid.RowCount)
            Host.Type(Grid, 0, 4, "777")
            Assert.True(H.Pump(5000, Function() P.Has("write DB1:0=0309") And H.Has("ReadValue_ 0 777")), String.Join("|", P.Writes) & " / " & String.Join("|", H.Events))
            Assert.Equal("777", Grid.Rows(0).Cells(3).Value)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedWritesAnswerTheOldValue()
        Using P As New Plc("DB1:0=0005"), H As New Host
            H.Load(P.Network(20), {G1}, Host.Tag(G1, "DB1.DBW 0", "Speed", "Usigned int16"))
            H.Server.Value_(0) = "9"
            Assert.Equal({"ReadValue_ 0 ", "SetErr_ 0"}, H.Events.ToArray())
            H.Server.Connect_ = True
            Connected(H)
            Assert.True(H.Pump(3000, Function() H.Has("ReadValue_ 0 5")))
            H.Events.Clear()
            H.Server.Value_(0) = "70000"
            H.Server.Value_(1) = "1"
            Assert.Equal({"ReadValue_ 0 5", "SetErr_ 0", "SetErr_ 1"}, H.Events.ToArray())
            H.Pump(500)
            Assert.Empty(P.Writes)
        End Using
    End Sub

    <Fact>
    Public Sub StalledWriteReplyIsReportedForItsRowAndTheNextWriteGoesThrough()
        Using P As New Plc("DB1:0=000100020003"), H As New Host
            H.Load(P.Network(20), {G1}, Host.Tag(G1, "DB1.DBW 0", "A", "Usigned int16"), Host.Tag(G1, "DB1.DBW 2", "B", "Usigned int16"), Host.Tag(G1, "DB1.DBW 4", "C", "Usigned int16"))
            H.Server.Connect_ = True
            Connected(H)
            Assert.True(H.Pump(3000, Function() H.Has("ReadValue_ 2 3")))
            H.Events.Clear()
            P.StallWrite = True
            H.Server.Value_(1) = "77"
            Assert.True(H.Pump(8000, Function() H.Has("SetErr_ 1")), String.Join("|", H.Events))
            Assert.Contains("ReadValue_ 1 2", H.Events)
            Assert.DoesNotContain(H.Events, Function(e) e = "SetErr_ 0" Or e = "SetErr_ 2")
            H.Server.Value_(2) = "88"
            Assert.True(H.Pump(8000, Function() P.Has("write DB1:4=0058") And H.Has("ReadValue_ 2 88")), String.Join("|", P.Writes) & " / " & String.Join("|", H.Events))
        End Using
    End Sub

    <Fact>
    Public Sub SilentAdapterTimesOutAndDisconnects()
        Using P As New Plc("DB1:0=04D2"), H As New Host
            H.Load(P.Network(20), {G1}, Host.Tag(G1, "DB1.DBW 0", "Speed", "Usigned int16"))
            H.Server.Connect_ = True
            Connected(H)
            P.Freeze()
            Assert.True(H.Pump(10000, Function() H.Has("TimeOut_")), String.Join("|", H.Events))
            Assert.Contains("Connected_ False", H.Events)
            Assert.True(H.Server.Connect.Enabled)
            Assert.False(H.Server.SerialPort1.IsOpen)
        End Using
    End Sub
End Class
