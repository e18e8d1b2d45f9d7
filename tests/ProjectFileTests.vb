Imports System.IO

Public Class ProjectFileTests

    <Fact>
    Public Sub SavedProjectLoadsBackTheSame()
        Dim Source As String = Host.ProjectFile("Mpi Net.'0,19200,/dev/ttyUSB90,100,187500", "Station 1'Adress 2",
            {"Group 1'Cycle 1", "Group 2'Cycle 5"},
            {"Station 1'Adress 2¶Group 1¶Cycle 1¶MW 10¶Speed¶Usigned int16¶0¶",
             "Station 1'Adress 2¶Group 1¶Cycle 1¶M 0.1¶Run¶Boolean¶False¶",
             "Station 1'Adress 2¶Group 2¶Cycle 5¶DB1.DBD 4¶Level¶Floatpoint¶0¶"})
        Dim Saved As String = Path.GetTempFileName()
        Dim Info As String, Tags As String(,)
        Using First As New Host
            First.Server.LoadSettings_ = Source
            First.Server.SaveSettings_(Saved)
            Info = First.Server.NetworkInfo_
            Tags = First.Server.TagList_()
        End Using
        Using Second As New Host
            Second.Server.LoadSettings_ = Saved
            Assert.Equal("Mpi Net.'0,19200,/dev/ttyUSB90,100,187500", Second.Server.NetworkInfo_)
            Assert.Equal(Info, Second.Server.NetworkInfo_)
            Dim Back As String(,) = Second.Server.TagList_()
            Assert.Equal(3, Back.GetLength(1))
            Assert.Equal(Tags, Back)
            Assert.Equal("DB1.DBD 4", Back(3, 2))
            Assert.Empty(Second.Events)
        End Using
    End Sub

    <Fact>
    Public Sub EachNetworkKeepsItsOwnStationsAndGroups()
        Dim Source As String = Path.GetTempFileName()
        File.WriteAllLines(Source, {"D¶1¶1¶1¶1¶1¶1¶", "A¶Mpi Net.'0,19200,/dev/ttyUSB89,100,187500", "B¶Station 1'Adress 2", "C¶Group 1'Cycle 1",
                                    "A¶Mpi Net.'1,19200,/dev/ttyUSB88,100,187500", "B¶Station 2'Adress 3", "C¶Group 2'Cycle 1"}, System.Text.Encoding.UTF8)
        Using H As New Host
            H.Server.LoadSettings_ = Source
            Assert.Empty(H.Events)
            Assert.Equal("Group 1'Cycle 1", H.Server.TreeView1.Nodes(0).Nodes(0).Nodes(0).Text)
            Assert.Equal("Group 2'Cycle 1", H.Server.TreeView1.Nodes(1).Nodes(0).Nodes(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub MissingFileRaisesFileNotFound()
        Using H As New Host
            H.Server.LoadSettings_ = Path.Combine(Path.GetTempPath(), "no-such-project.mpi")
            Assert.Equal({"GenericErr_ File not found!"}, H.Events.ToArray())
        End Using
    End Sub
End Class
