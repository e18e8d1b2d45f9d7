''' <summary>
''' The properties, functions and events that a host uses.
''' </summary>
Public Class HostSurfaceTests

    Private Const G1 As String = "Group 1'Cycle 1"
    Private Const G2 As String = "Group 2'Cycle 5"

    <Fact>
    Public Sub NetworkAndStationSettersRewriteTheNodesWhileDisconnected()
        Using P As New Plc, H As New Host
            H.Load(P.Network, {G1, G2}, Host.Tag(G1, "MW 10", "Speed", "Usigned int16"), Host.Tag(G2, "MW 12", "Level", "Usigned int16"))
            Dim Tree As TreeView = H.Server.TreeView1
            H.Server.ComPort_ = "/dev/ttyS5"
            H.Server.PcBaudrate_ = 38400
            H.Server.PlcBaudrate_ = 19200
            H.Server.PcMpiAdress_ = 4
            H.Server.PcMpiAdress_ = 2
            Assert.Equal("Mpi Net.'4,38400,/dev/ttyS5,100,19200,", Tree.Nodes(0).Text)
            H.Server.StationAdress_ = 4
            H.Server.StationAdress_ = 9
            Assert.Equal("Station 1'Adress 9", Tree.Nodes(0).Nodes(0).Text)
            Assert.Equal(9, H.Server.StationAdress_)
            H.Click(Tree.Nodes(0).Nodes(0).Nodes(0), MouseButtons.Left)
            H.Click(Tree.Nodes(0), MouseButtons.Left)
            Dim Tags(,) As String = H.Server.TagList_()
            Assert.Equal({"Station 1'Adress 9", "Station 1'Adress 9"}, {Tags(0, 0), Tags(0, 1)})

            H.Server.NetworkInfo_ = P.Network
            Assert.Equal(P.Network, H.Server.NetworkInfo_)
            Assert.Equal(P.Port, H.Server.ComPort_)
            Assert.Equal(0, H.Server.PcMpiAdress_)
            Assert.Equal(187500UI, H.Server.PlcBaudrate_)

            H.Server.Connect_ = True
            Assert.True(H.Pump(8000, Function() H.Has("Connected_ True")))
            Assert.True(H.Server.TagListErr_())
            H.Server.ComPort_ = "/dev/ttyS6"
            H.Server.NetworkInfo_ = "Mpi Net.'1,9600,/dev/ttyS1,50,19200"
            H.Server.PollInterval_ = 300
            Assert.Equal("Mpi Net.'0,19200," & P.Port & ",300,187500,", Tree.Nodes(0).Text)
            Assert.Equal(300, H.Server.PollInterval_)
        End Using
    End Sub

    <Fact>
    Public Sub TagListGroupListsCyclesAndNamesNotAvailable()
        Using H As New Host
            H.Load("Mpi Net.'0,19200,/dev/ttyUSB89,100,187500", {G1, G2},
                   Host.Tag(G1, "MW 10", "Speed", "Usigned int16"), Host.Tag(G1, "MW 12", "Tag_2", "Signed int16"), Host.Tag(G2, "M 0.1", "Run", "Boolean"))
            Dim Tags(,) As String = H.Server.TagList_()
            Assert.Equal({7, 3}, {Tags.GetLength(0), Tags.GetLength(1)})
            Assert.Equal({"Station 1'Adress 2", "Group 2", "Cycle 5", "M 0.1", "Run", "Boolean"}, Enumerable.Range(0, 6).Select(Function(c) Tags(c, 2)))
            Assert.Equal({"Station 1,Group 1,1", "Station 1,Group 2,5"}, CType(H.Server.CreateGroupList(), String()))
            Assert.Equal({1US, 5US}, CType(H.Server.CreateGroupListValue(), UShort()))

            H.Server.GroupCycle_("Group 2") = 20000
            Assert.Equal(10000, H.Server.GroupCycle_("Group 2"))
            Assert.Equal("Group 2'Cycle 10000", H.Server.TreeView1.Nodes(0).Nodes(0).Nodes(1).Text)
            Assert.Equal("Cycle 10000", H.Server.DataGridView2.Rows(2).Cells(2).Value)
            Assert.Equal(0, H.Server.GroupCycle_("Nothing"))

            H.Server.NotAvailableTagName({"Tag_7", "Motor"})
            Dim Grid As DataGridView = H.Server.DataGridView1
            H.Click(H.Server.TreeView1.Nodes(0).Nodes(0).Nodes(0), MouseButtons.Left)
            Host.Type(Grid, 2, 0, "mb4")
            Host.Type(Grid, 0, 1, "Motor")
            Assert.Equal("Tag_8", Grid.Rows(2).Cells(1).Value)
            Assert.Equal("Same Tag name detection!", Grid.Rows(0).Cells(1).ErrorText)
        End Using
    End Sub

    <Fact>
    Public Sub AppearancePropertiesShowHideAndSwitch()
        Using H As New Host
            H.Load("Mpi Net.'0,19200,/dev/ttyUSB89,100,187500", {G1}, Host.Tag(G1, "MW 10", "Speed", "Usigned int16"))
            Dim S As Global.MpiServer.MpiServer = H.Server
            S.FileMenu_ = False
            Assert.False(S.NewButton.Visible Or S.OpenButton.Visible Or S.SaveButton.Visible Or S.SaveAs.Visible)
            S.FileMenu_ = True
            Assert.True(S.SaveAs.Visible)
            S.ConnectButton_ = False
            Assert.False(S.Connect.Visible Or S.DisConnect.Visible)
            S.ToolStrip_ = False
            Assert.False(S.ToolStrip1.Visible)
            Assert.Equal(0, S.SplitContainer1.Top)
            S.ToolStrip_ = True
            Assert.Equal(25, S.SplitContainer1.Top)
            S.StatusStrip_ = False
            Assert.False(S.StatusStrip1.Visible)
            Assert.Equal(S.Height - 25, S.SplitContainer1.Height)

            Dim Station As TreeNode = S.TreeView1.Nodes(0).Nodes(0)
            S.TreeviewMenu_ = False
            H.Invoke("TreeView1_MouseUp", S.TreeView1, New MouseEventArgs(MouseButtons.Right, 1, Station.Bounds.X + 2, Station.Bounds.Y + 2, 0))
            Assert.False(S.GroupMenu.Visible)
            S.TreeviewMenu_ = True
            H.Invoke("TreeView1_MouseUp", S.TreeView1, New MouseEventArgs(MouseButtons.Right, 1, Station.Bounds.X + 2, Station.Bounds.Y + 2, 0))
            Assert.True(S.GroupMenu.Visible)
            S.GroupMenu.Close()

            H.Click(Station.Nodes(0), MouseButtons.Left)
            S.DataGridMenu_ = False
            H.Invoke("DataGridView1_MouseClick", S.DataGridView1, New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
            Assert.False(S.DataGridMenu.Visible)
            S.DataGridMenu_ = True
            H.Invoke("DataGridView1_MouseClick", S.DataGridView1, New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
            Assert.True(S.DataGridMenu.Visible)
            S.DataGridMenu.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MouseAndKeyEventsAreRaisedAgainWithTheControlAsSender()
        Using H As New Host
            Dim Seen As New List(Of String)
            Dim S As Global.MpiServer.MpiServer = H.Server
            AddHandler S.MouseDown, Sub(sender, e) Seen.Add("Down " & (sender Is S) & " " & e.X)
            AddHandler S.MouseUp, Sub(sender, e) Seen.Add("Up " & (sender Is S) & " " & e.X)
            AddHandler S.MouseMove, Sub(sender, e) Seen.Add("Move " & (sender Is S) & " " & e.X)
            AddHandler S.KeyDown, Sub(sender, e) Seen.Add("Key " & (sender Is S) & " " & e.KeyCode.ToString)
            Dim Mouse As New MouseEventArgs(MouseButtons.Left, 1, 7, 7, 0)
            For Each Source As String In {"TreeView1", "DataGridView1", "ToolStrip1"}
                H.Invoke(Source & "_MouseDown", Nothing, Mouse)
                H.Invoke(Source & "_MouseMove", Nothing, Mouse)
                H.Invoke(Source & "_KeyDown", Nothing, New KeyEventArgs(Keys.F5))
            Next
            H.Invoke("DataGridView1_MouseUp", Nothing, Mouse)
            H.Invoke("ToolStrip1_MouseUp", Nothing, Mouse)
            H.Invoke("TreeView1_MouseUp", S.TreeView1, Mouse)
            Assert.Equal({"Down True 7", "Move True 7", "Key True F5", "Down True 7", "Move True 7", "Key True F5",
                          "Down True 7", "Move True 7", "Key True F5", "Up True 7", "Up True 7", "Up True 7"}, Seen.ToArray())
        End Using
    End Sub
End Class
