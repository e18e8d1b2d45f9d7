''' <summary>
''' Project editing through the tree's menu, the tag grid and its menu, the file buttons and the
''' host's properties, with dialogs and message boxes answered by the test.
''' </summary>
Public Class EditingTests

    Private Const Net As String = "Mpi Net.'0,19200,/dev/ttyUSB89,100,187500"

    Private Shared Function Station(ByVal H As Host) As TreeNode
        Return H.Server.TreeView1.Nodes(0).Nodes(0)
    End Function

    Private Shared Sub Dialog(ByVal H As Host, ByVal Address As Integer)
        H.Answer(Function(Shown)
                     Dim Props As NetProperties = TryCast(Shown, NetProperties)
                     If Props Is Nothing Then Return False
                     Props.NumericUpDown1.Value = Address
                     Props.OK_Button.PerformClick()
                     Return True
                 End Function)
    End Sub

    <Fact>
    Public Sub NetworkAddPropertiesAndDelete()
        Using P As New Plc, H As New Host
            H.Server.LoadSettings_ = ""
            H.Invoke("TreeView1_MouseUp", H.Server.TreeView1, New MouseEventArgs(MouseButtons.Right, 1, 10, 200, 0))
            H.Server.GroupMenu.Close()
            Assert.True(H.Server.AddNet.Enabled)
            Dim Ports As String() = Nothing
            H.Answer(Function(Shown)
                         Dim Props As NetProperties = TryCast(Shown, NetProperties)
                         If Props Is Nothing Then Return False
                         Ports = Props.ComboBox1.Items.Cast(Of String).ToArray()
                         Props.NumericUpDown1.Value = 3
                         Props.ComboBox1.SelectedItem = P.Port
                         Props.OK_Button.PerformClick()
                         Return True
                     End Function)
            H.Server.AddNet.PerformClick()
            Assert.Contains(P.Port, Ports)
            Assert.Equal("Mpi Net.'3,19200," & P.Port & ",100,187500", H.Server.NetworkInfo_)
            Assert.Equal(3, H.Server.PcMpiAdress_)

            H.Click(H.Server.TreeView1.Nodes(0))
            H.Server.AddToolStripMenuItem.PerformClick()
            Assert.Equal("Station 1'Adress 0", Station(H).Text)

            ' An address that the station holds is refused and the dialog shown again.
            Dim Shows As Integer
            H.Click(H.Server.TreeView1.Nodes(0))
            H.Answer(Function(Shown)
                         Dim Props As NetProperties = TryCast(Shown, NetProperties)
                         If Props Is Nothing Then Return False
                         Shows += 1
                         If Shows = 1 Then
                             Assert.Equal(3, Props.NumericUpDown1.Value)
                             Assert.Equal(P.Port, Props.ComboBox1.SelectedItem)
                             Props.NumericUpDown1.Value = 0
                         Else
                             Assert.Equal(Color.Salmon, Props.NumericUpDown1.BackColor)
                             Props.NumericUpDown1.Value = 7
                         End If
                         Props.OK_Button.PerformClick()
                         Return Shows = 2
                     End Function)
            H.Server.PropertiesNet.PerformClick()
            Assert.Equal(2, Shows)
            Assert.Equal("Mpi Net.'7,19200," & P.Port & ",100,187500", H.Server.NetworkInfo_)

            H.Press("Cancel")
            H.Server.DeleteNet.PerformClick()
            Assert.Equal(1, H.Server.TreeView1.Nodes.Count)
            H.Press("OK")
            H.Server.DeleteNet.PerformClick()
            Assert.Equal(0, H.Server.TreeView1.Nodes.Count)
            Assert.Equal(0, H.Server.DataGridView2.RowCount)
        End Using
    End Sub

    <Fact>
    Public Sub StationsAddRenameReaddressAndDelete()
        Using H As New Host
            H.Load(Net, {"Group 1'Cycle 1"}, Host.Tag("Group 1'Cycle 1", "MW 10", "Speed", "Usigned int16"))
            ' The loaded station sits at address 2; a new one takes the lowest free number and address.
            H.Server.TreeView1.Nodes(0).Nodes(0).Text = "Station 1'Adress 2"
            H.Click(Station(H))
            Dim Name As ToolStripTextBox = H.Server.StationName
            Dim Adress As ToolStripTextBox = H.Server.StationAdr
            Assert.Equal("Station 1", Name.Text)
            Assert.Equal("2", Adress.Text)

            Name.Text = "Press/1"
            H.Invoke("StationName_KeyDown", Name, New KeyEventArgs(Keys.Enter))
            Assert.Equal({"GenericErr_ / Illegal Character"}, H.Events.ToArray())
            Name.Text = "Press"
            H.Invoke("StationName_KeyDown", Name, New KeyEventArgs(Keys.Enter))
            Assert.Equal("Press'Adress 2", Station(H).Text)
            Assert.Equal("Press'Adress 2", H.Server.DataGridView2.Rows(0).Cells(0).Value)
            ' A second rename, with the station still selected, takes its tags along too.
            Name.Text = "Line"
            H.Invoke("StationName_KeyDown", Name, New KeyEventArgs(Keys.Enter))
            Assert.Equal("Line'Adress 2", H.Server.DataGridView2.Rows(0).Cells(0).Value)

            H.Click(Station(H))
            Adress.Text = "300"
            H.Invoke("StationAdr_KeyDown", Adress, New KeyEventArgs(Keys.Enter))
            Assert.Equal(Color.Salmon, Adress.BackColor)
            Adress.Text = "0"
            H.Invoke("StationAdr_KeyDown", Adress, New KeyEventArgs(Keys.Enter))
            Assert.Equal(Color.Salmon, Adress.BackColor)
            Adress.Text = "12"
            H.Invoke("StationAdr_Validated", Adress, EventArgs.Empty)
            Assert.Equal(Color.LightGreen, Adress.BackColor)
            Assert.Equal("Line'Adress 12", Station(H).Text)
            Assert.Equal("Line'Adress 12", H.Server.DataGridView2.Rows(0).Cells(0).Value)
            Assert.Equal(12, H.Server.StationAdress_)
            Adress.Text = "13"
            H.Invoke("StationAdr_KeyDown", Adress, New KeyEventArgs(Keys.Enter))
            Assert.Equal("Line'Adress 13", H.Server.DataGridView2.Rows(0).Cells(0).Value)

            H.Server.TreeView1.Nodes(0).Nodes.Clear()
            H.Click(H.Server.TreeView1.Nodes(0))
            H.Server.AddToolStripMenuItem.PerformClick()
            Assert.Equal("Station 1'Adress 1", Station(H).Text)
        End Using
    End Sub

    <Fact>
    Public Sub StationDeleteRemovesItsTags()
        Using H As New Host
            H.Load(Net, {"Group 1'Cycle 1"}, Host.Tag("Group 1'Cycle 1", "MW 10", "Speed", "Usigned int16"))
            H.Click(Station(H))
            H.Press("OK")
            H.Server.DEleToolStripMenuItem.PerformClick()
            Assert.Equal(0, H.Server.TreeView1.Nodes(0).Nodes.Count)
            Assert.Equal(0, H.Server.DataGridView2.RowCount)
        End Using
    End Sub

    <Fact>
    Public Sub GroupsAddRenameCycleAndDelete()
        Using H As New Host
            H.Load(Net, {"Group 1'Cycle 1"}, Host.Tag("Group 1'Cycle 1", "MW 10", "Speed", "Usigned int16"))
            H.Click(Station(H))
            H.Server.AddGroup.PerformClick()
            Assert.Equal("Group 2'Cycle 1", Station(H).Nodes(1).Text)

            Dim Group As TreeNode = Station(H).Nodes(0)
            H.Click(Group)
            H.Server.NameSec.Text = "Group 2"
            H.Invoke("NameSec_KeyDown", H.Server.NameSec, New KeyEventArgs(Keys.Enter))
            Assert.Equal(Color.Salmon, H.Server.NameSec.BackColor)
            H.Server.NameSec.Text = "Fast"
            H.Invoke("NameSec_KeyDown", H.Server.NameSec, New KeyEventArgs(Keys.Enter))
            H.Server.CycleSec.Text = "20000"
            H.Invoke("CycleSec_KeyDown", H.Server.CycleSec, New KeyEventArgs(Keys.Enter))
            Assert.Equal(Color.Salmon, H.Server.CycleSec.BackColor)
            H.Server.CycleSec.Text = "5000"
            H.Invoke("CycleSec_KeyDown", H.Server.CycleSec, New KeyEventArgs(Keys.Enter))
            Assert.Equal("Fast'Cycle 5000", Group.Text)
            Assert.Equal("Fast", H.Server.DataGridView2.Rows(0).Cells(1).Value)
            Assert.Equal("Cycle 5000", H.Server.DataGridView2.Rows(0).Cells(2).Value)
            Assert.Equal(5000, H.Server.GroupCycle_("Fast"))

            ' The station's last group: the station is then selected and its tags shown.
            H.Click(Station(H).Nodes(1))
            H.Server.DeleteGroup.PerformClick()
            Assert.Equal(1, Station(H).Nodes.Count)
            Assert.Same(Station(H), H.Server.TreeView1.SelectedNode)
            Assert.Equal(1, H.Server.DataGridView2.RowCount)
            Assert.Equal(1, H.Server.DataGridView1.RowCount)
            Assert.Equal("Speed", H.Server.DataGridView1.Rows(0).Cells(1).Value)
        End Using
    End Sub

    <Fact>
    Public Sub GroupGridNormalisesFillsAndMarksTags()
        Using H As New Host
            H.Load(Net, {"Group 1'Cycle 1", "Group 2'Cycle 1"}, Host.Tag("Group 1'Cycle 1", "MW 10", "Speed", "Usigned int16"), Host.Tag("Group 2'Cycle 1", "MB 0", "Flags", "Usigned int8"))
            Dim Grid As DataGridView = H.Server.DataGridView1
            H.Click(Station(H).Nodes(0), MouseButtons.Left)
            Assert.True(Grid.AllowUserToAddRows)
            For Each Address As String In {"mw12", "db1.dbx0.1", "xx5", "ib3", "qd4", "m1.2"}
                Host.Type(Grid, Grid.RowCount - 1, 0, Address)
            Next
            Host.Type(Grid, 5, 1, "Flags")
            Assert.Equal("Same Tag name detection!", Grid.Rows(5).Cells(1).ErrorText)
            Host.Type(Grid, 5, 1, "Speed")
            Host.Type(Grid, 6, 1, "a,b")
            Host.Type(Grid, 4, 4, "300")
            Grid.Rows(2).Cells(2).Value = "Usigned int16"
            Host.Type(Grid, 3, 4, "")
            ' Another node and back: the rows are kept and checked again.
            H.Click(Station(H).Nodes(1), MouseButtons.Left)
            Assert.Equal(1, Grid.RowCount - 1)
            H.Click(Station(H).Nodes(0), MouseButtons.Left)
            Dim Rows As New List(Of String)
            For i As Integer = 0 To Grid.RowCount - 2
                Rows.Add(String.Join("|", Enumerable.Range(0, 5).Select(Function(c) Grid.Rows(i).Cells(c).Value & "!" & Grid.Rows(i).Cells(c).ErrorText)))
            Next
            Assert.Equal({"MW 10!|Speed!|Usigned int16!|0!|!",
                          "MW 12!|Tag_1!|Usigned int16!|0!|!",
                          "DB1.DBX 0.1!|Tag_2!|Usigned int16!Wrong value type!|False!|!",
                          "XX5!Wrong Adress!|!Same Tag name detection!|!Wrong value type!|!|!",
                          "IB 3!|Tag_3!|Usigned int8!|0!|300!Wrong Value!",
                          "QD 4!|Speed!Same Tag name detection!|Usigned int32!|0!|!",
                          "M 1.2!|a,b!Illegal character!|Boolean!|False!|!"}, Rows.ToArray())
            Assert.Contains("GenericErr_ , Illegal Character", H.Events)
            Assert.Equal("8", H.Server.TagCount.Text)

            H.Click(Station(H), MouseButtons.Left)
            Assert.Equal(8, Grid.RowCount)
            Assert.False(Grid.AllowUserToAddRows)
            Assert.True(Grid.Columns(0).ReadOnly)
            H.Click(H.Server.TreeView1.Nodes(0), MouseButtons.Left)
            Assert.Equal(8, Grid.RowCount)
            Assert.True(Grid.Columns(1).ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub GridMenuAndKeysInsertCutCopyPasteDelete()
        Using H As New Host
            H.Load(Net, {"Group 1'Cycle 1"}, Host.Tag("Group 1'Cycle 1", "MW 10", "Speed", "Usigned int16"), Host.Tag("Group 1'Cycle 1", "MB 20", "Level", "Usigned int8"))
            Dim Grid As DataGridView = H.Server.DataGridView1
            H.Click(Station(H).Nodes(0), MouseButtons.Left)
            Dim RightClick As New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)
            Grid.ClearSelection()
            H.Invoke("DataGridView1_MouseClick", Grid, RightClick)
            H.Server.DataGridMenu.Close()
            Assert.False(H.Server.CopyToolStripMenuItem.Enabled)

            Grid.CurrentCell = Grid.Rows(0).Cells(0)
            Grid.Rows(0).Selected = True
            H.Invoke("DataGridView1_MouseClick", Grid, RightClick)
            H.Server.DataGridMenu.Close()
            Assert.True(H.Server.CopyToolStripMenuItem.Enabled)
            H.Server.CopyToolStripMenuItem.PerformClick()
            Grid.CurrentCell = Grid.Rows(1).Cells(0)
            H.Server.PasteToolStripMenuItem.PerformClick()
            Assert.Equal({"Speed", "Speed1", "Level"}, Names(H))

            Grid.ClearSelection()
            Grid.Rows(2).Selected = True
            H.Invoke("DataGridView1_KeyPress", Grid, New KeyPressEventArgs(ChrW(24)))
            Assert.Equal({"Speed", "Speed1"}, Names(H))
            Grid.CurrentCell = Grid.Rows(0).Cells(0)
            H.Invoke("DataGridView1_KeyPress", Grid, New KeyPressEventArgs(ChrW(22)))
            Assert.Equal({"Level", "Speed", "Speed1"}, Names(H))
            Grid.ClearSelection()
            Grid.Rows(1).Selected = True
            H.Invoke("DataGridView1_KeyPress", Grid, New KeyPressEventArgs(ChrW(3)))
            Grid.CurrentCell = Grid.Rows(3).Cells(0)
            H.Invoke("DataGridView1_KeyPress", Grid, New KeyPressEventArgs(ChrW(22)))
            Assert.Equal({"Level", "Speed", "Speed1", "Speed2"}, Names(H))

            Grid.CurrentCell = Grid.Rows(1).Cells(0)
            H.Server.Insert.PerformClick()
            Assert.Equal(6, Grid.RowCount)
            Assert.Equal("Wrong Adress!", Grid.Rows(1).Cells(0).ErrorText)
            Grid.ClearSelection()
            Grid.Rows(1).Selected = True
            Grid.Rows(2).Selected = True
            H.Server.DeleteToolStripMenuItem.PerformClick()
            Assert.Equal({"Level", "Speed1", "Speed2"}, Names(H))
            Assert.Equal("3", H.Server.TagCount.Text)
        End Using
    End Sub

    Private Shared Function Names(ByVal H As Host) As String()
        Return Enumerable.Range(0, H.Server.DataGridView2.RowCount).Select(Function(i) CStr(H.Server.DataGridView2.Rows(i).Cells(4).Value)).ToArray()
    End Function

    <Fact>
    Public Sub FilesNewOpenSaveAndSaveAs()
        Dim Saved As String = IO.Path.Combine(IO.Path.GetTempPath(), "saved-" & Guid.NewGuid().ToString("N") & ".mpi")
        Using H As New Host
            H.Server.SaveButton.PerformClick()
            Assert.Equal({"GenericErr Project is empty!"}, H.Events.ToArray())
            H.Load(Net, {"Group 1'Cycle 1"}, Host.Tag("Group 1'Cycle 1", "MW 10", "Speed", "Usigned int16"))
            H.Server.NewButton.PerformClick()
            Assert.Equal(0, H.Server.TreeView1.Nodes.Count)
            Assert.Equal(0, H.Server.DataGridView2.RowCount)
            Assert.Equal("", H.Server.FileName_)

            H.Load(Net, {"Group 1'Cycle 1"}, Host.Tag("Group 1'Cycle 1", "MW 10", "Speed", "Usigned int16"))
            H.Server.FileName_ = ""
            H.Server.StatusStrip_ = False
            H.Server.DataGridMenu_ = False
            H.Server.SaveFileDialog1.FileName = Saved
            H.Press("Save")
            H.Server.SaveButton.PerformClick()
            Assert.Equal(Saved, H.Server.FileName_)
            Dim Lines() As String = IO.File.ReadAllLines(Saved)
            Assert.Equal({"D¶1¶1¶1¶0¶1¶0¶", "A¶" & Net, "B¶Station 1'Adress 2", "C¶Group 1'Cycle 1",
                          "Tag¶Station 1'Adress 2¶Group 1¶Cycle 1¶MW 10¶Speed¶Usigned int16¶¶"}, Lines)
        End Using
        Using H As New Host
            H.Server.OpenFileDialog1.FileName = Saved
            H.Press("Open")
            H.Server.OpenButton.PerformClick()
            Assert.Equal(Net, H.Server.NetworkInfo_)
            Assert.Equal("Speed", H.Server.DataGridView2.Rows(0).Cells(4).Value)
            Assert.False(H.Server.StatusStrip_)
            Assert.False(H.Server.DataGridMenu_)
            Assert.True(H.Server.FileMenu_)
            H.Server.PollInterval_ = 250
            H.Server.SaveButton.PerformClick()
            Assert.Equal("A¶Mpi Net.'0,19200,/dev/ttyUSB89,250,187500,", IO.File.ReadAllLines(Saved)(1))
        End Using
    End Sub
End Class
