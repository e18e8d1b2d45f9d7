Imports System.IO.Ports
Imports System.ComponentModel
Imports System.Threading
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO

Partial Public Class MpiServer
    Inherits UserControl

    ''' <summary>
    ''' XORs Boy-1 bytes starting at index and stores the result in the byte after them. For
    ''' example, index 0 and Boy 4 put the XOR of bytes 0 to 2 into byte 3.
    ''' </summary>
    Private Sub Bcc(ByVal index As Integer, ByVal Boy As Integer)
        Dim Bcc As Integer
        Dim cnt As Integer
        For cnt = index To index + Boy - 2
            Bcc = Bcc Xor Byt_(cnt)
        Next
        Byt_(cnt) = Bcc
    End Sub
    ''' <summary>
    ''' True when the XOR of bytes 0 to Boy-1 equals byte Boy.
    ''' </summary>
    Function Bcc_Rcv(ByVal Boy As Integer)
        Dim Bcc As Integer
        Dim i As Integer
        For i = 0 To Boy - 1
            Bcc = Bcc Xor Byt_Rcv_(i)
        Next
        If Byt_Rcv_(i) = Bcc Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The first tick after Poke_ drops below 1 only arms it. Only a second tick with Poke_ still
    ''' at 1 or above counts as a timeout and disconnects.
    ''' </summary>
    Private Sub TimeOut_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeOut.Tick
        If Poke_ < 1 Then
            Poke_ = 1
        Else
            ConFault = True
            ' The bad counter wraps to 0 at 2000000000 so the text stays within Integer range.
            If BadCount.Text < 2000000000 Then
                BadCount.Text = Val(BadCount.Text) + 1
            Else
                BadCount.Text = 0
            End If
            ConOff()
            RaiseEvent TimeOut_(Me)
        End If
    End Sub
    Private Sub ConOff()
        ' Errors are skipped so a failing Close still lets the buttons and grid be restored.
        On Error Resume Next

        If SerialPort1.IsOpen Then
            SerialPort1.Close()
        End If
        TimeOut.Enabled = False
        Poke.Enabled = False
        DisConnect.Enabled = False
        Connect.Enabled = True
        ProgressBar1.Visible = False
        NewButton.Enabled = True
        OpenButton.Enabled = True
        SaveButton.Enabled = True
        SaveAs.Enabled = True

        RaiseEvent Connected_(Me, False)
        Connection_ = False
        ' Rows are editable only when a group node (level 2) is selected, matching
        ' TreeView1_MouseUp.
        If SelectNode = 2 Then
            DataGridView1.Columns(0).ReadOnly = False
            DataGridView1.Columns(1).ReadOnly = False
            DataGridView1.Columns(2).ReadOnly = False
            DataGridView1.AllowUserToAddRows = True
            DataGridView1.AllowUserToDeleteRows = True
        Else
            DataGridView1.Columns(0).ReadOnly = True
            DataGridView1.Columns(1).ReadOnly = True
            DataGridView1.Columns(2).ReadOnly = True
            DataGridView1.AllowUserToAddRows = False
            DataGridView1.AllowUserToDeleteRows = False
        End If
        If AutoStart_ = True Then ReStart.Enabled = True
    End Sub

    Private Sub ReadValue()
        Dim Veri(3) As Byte
        Dim Tmp_ As Integer
        Dim SayilanByt As UInt16 = 10000
        Dim Deger As String
        Dim Offset As Byte
        Dim Nihai_ As Byte
        Dim Err_ As Boolean
        Dim BitArrayVal As Collections.BitArray
        Dim Bytes() As Byte
        Dim SiPr As Integer
        Dim SiArr As System.Collections.BitArray
        Dim SiVal() As Byte
        Dim SiSayi As Integer
        ' A frame is decoded only when byte 5 equals Byt15_Hile_; otherwise nothing changes and
        ' GroupCyc is not called.
        If Byt15_Hile_ = Byt_Rcv_(5) Then


            Dim YeniByt As UInt16 = 0

            If (Connection_ = False) Then
                RaiseEvent Connected_(Me, True)
                Connection_ = True
            End If

            ' The data start is 24 plus half the count of 16-bytes among the first 25 bytes. For
            ' example, four 16s give Nihai_ = 26 and none give 24. Nihai_ is a Byte, so an odd
            ' half is rounded on assignment.
            For Tmp_ = 0 To 24
                If (Byt_Rcv_(Tmp_) = 16) Then Nihai_ = Nihai_ + 1
            Next
            Nihai_ = Nihai_ / 2 + 24


            QueryBytCount.Text = BeklenenByt_
            ConFault = False
            Do
                Err_ = False
                Veri(3) = Byt_Rcv_(Nihai_ + YeniByt + Offset)
                ' Each 16 in the data takes one extra byte, so Offset shifts every later read.
                ' SayilanByt holds the YeniByt already counted, so packed Boolean rows re-reading the
                ' same byte do not add the offset twice. It starts at 10000 so position 0 is not
                ' suppressed.
                If (Veri(3) = 16) And (SayilanByt <> YeniByt) Then
                    Offset = Offset + 1
                    SayilanByt = YeniByt
                End If

                ' Cells(5) holds the type name, and the strings must match exactly, including the
                ' "Usigned" spelling. If no name matches, Deger keeps its previous value.
                If DataGridView2.Rows(RowNo_).Cells(5).Value = "Boolean" Then
                    Bytes = BitConverter.GetBytes(Veri(3))
                    BitArrayVal = New Collections.BitArray(Bytes)
                    Deger = BitArrayVal(DataGridView2.Rows(RowNo_).Cells(12).Value)
                    ' Consecutive Boolean rows with equal cells 1, 9, 10 and 11 and a bit index in
                    ' cells(12) take their bits from the same byte, so YeniByt is not advanced.
                    If (DataGridView2.RowCount - 1 >= (RowNo_ + 1)) Then
                        If (DataGridView2.Rows(RowNo_).Cells(11).Value <> DataGridView2.Rows(RowNo_ + 1).Cells(11).Value) Then GoTo NextByte
                        If (DataGridView2.Rows(RowNo_ + 1).Cells(12).Value = "") Then GoTo NextByte
                        If (DataGridView2.Rows(RowNo_).Cells(9).Value <> DataGridView2.Rows(RowNo_ + 1).Cells(9).Value) Then GoTo NextByte
                        If (DataGridView2.Rows(RowNo_).Cells(10).Value <> DataGridView2.Rows(RowNo_ + 1).Cells(10).Value) Then GoTo NextByte
                        If (DataGridView2.Rows(RowNo_).Cells(1).Value <> DataGridView2.Rows(RowNo_ + 1).Cells(1).Value) Then GoTo NextByte
                        GoTo RowDecoded

                    End If
NextByte:
                    YeniByt = YeniByt + 1

                ElseIf DataGridView2.Rows(RowNo_).Cells(5).Value = "Usigned int8" Then
                    Deger = Veri(3)
                    YeniByt = YeniByt + 1
                ElseIf DataGridView2.Rows(RowNo_).Cells(5).Value = "Signed int8" Then
                    If Veri(3) < 128 Then
                        Deger = Veri(3)
                    Else
                        ' Two's complement: 200 becomes -56.
                        Deger = Veri(3) - 256
                    End If

                    YeniByt = YeniByt + 1
                Else


                    ' Multi-byte values arrive high byte first and are stored backwards in Veri, so
                    ' BitConverter's little-endian read yields the big-endian value. For example,
                    ' 0x12 0x34 gives ToUInt16(Veri, 2) = 4660.
                    Veri(2) = Byt_Rcv_(Nihai_ + YeniByt + 1 + Offset)
                    If Veri(2) = 16 Then Offset = Offset + 1
                    If DataGridView2.Rows(RowNo_).Cells(5).Value = "Counter" Then
                        ' BCD: the high byte must be below 10. For example, bytes 05 23 give 523,
                        ' and 05 07 give 507 after zero-padding the low byte.
                        If Veri(3) < 10 Then
                            Tmp_ = Hex(Veri(3))
                        Else
                            ' The row's two bytes are passed over, so the next row is read from its own.
                            Err_ = True
                            YeniByt = YeniByt + 2
                            GoTo RowDecoded
                        End If

                        If Veri(2) < 16 Then Tmp_ = Tmp_ & Chr(48)

                        Tmp_ = Tmp_ & Hex(Veri(2))
                        Deger = Tmp_
                        YeniByt = YeniByt + 2
                    ElseIf DataGridView2.Rows(RowNo_).Cells(5).Value = "Usigned int16" Then
                        Deger = BitConverter.ToUInt16(Veri, 2)
                        YeniByt = YeniByt + 2
                    ElseIf DataGridView2.Rows(RowNo_).Cells(5).Value = "Signed int16" Then
                        Deger = BitConverter.ToInt16(Veri, 2)
                        YeniByt = YeniByt + 2
                    ElseIf DataGridView2.Rows(RowNo_).Cells(5).Value = "Simatic Time" Then

                        Try
                            SiVal = BitConverter.GetBytes(Veri(3))
                            SiArr = New Collections.BitArray(SiVal)
                            ' Bits 4 and 5 of the high byte pick the multiplier 10, 100, 1000 or
                            ' 10000. For example, 0x21 0x50 gives multiplier 1000 and digits 150,
                            ' so 150000 is passed to S5Time.
                            SiSayi = 10
                            If SiArr(4) = True And SiArr(5) = False Then SiSayi = 100
                            If SiArr(4) = False And SiArr(5) = True Then SiSayi = 1000
                            If SiArr(4) = True And SiArr(5) = True Then SiSayi = 10000
                            ' Bit 4 set keeps Hex at two digits, so Mid takes the low nibble on every base.
                            SiPr = Hex(Veri(3) Or &H10)
                            SiPr = Mid(SiPr, 2, 1)
                            If Veri(2) < 16 Then SiPr = SiPr & Chr(48)
                            SiPr = SiPr & Hex(Veri(2))
                            If S5Time(SiPr * SiSayi) = True Then
                                Deger = Ret_Sayi
                            Else
                                Err_ = True
                            End If

                        Catch ex As Exception
                            Err_ = True
                        End Try
                        YeniByt = YeniByt + 2

                    Else

                        ' Four bytes, high first. Every 16 met pushes the following reads one byte
                        ' further.
                        Veri(1) = Byt_Rcv_(Nihai_ + YeniByt + 2 + Offset)
                        If Veri(1) = 16 Then Offset = Offset + 1
                        Veri(0) = Byt_Rcv_(Nihai_ + YeniByt + 3 + Offset)
                        If Veri(0) = 16 Then Offset = Offset + 1

                        If DataGridView2.Rows(RowNo_).Cells(5).Value = "Usigned int32" Then
                            Deger = BitConverter.ToUInt32(Veri, 0)
                            YeniByt = YeniByt + 4
                        ElseIf DataGridView2.Rows(RowNo_).Cells(5).Value = "Signed int32" Then
                            Deger = BitConverter.ToInt32(Veri, 0)
                            YeniByt = YeniByt + 4

                        ElseIf DataGridView2.Rows(RowNo_).Cells(5).Value = "Floatpoint" Then
                            Deger = BitConverter.ToSingle(Veri, 0)
                            YeniByt = YeniByt + 4
                        ElseIf DataGridView2.Rows(RowNo_).Cells(5).Value = "Time" Then

                            Deger = Time(BitConverter.ToInt32(Veri, 0))
                            YeniByt = YeniByt + 4
                        ElseIf DataGridView2.Rows(RowNo_).Cells(5).Value = "Time Of Day" Then
                            Deger = TimeOfDay(BitConverter.ToUInt32(Veri, 0))
                            YeniByt = YeniByt + 4
                        ElseIf DataGridView2.Rows(RowNo_).Cells(5).Value = "Date" Then
                            ' Only the first two of the four bytes give the day count added to
                            ' this fixed base date, but YeniByt still advances by 4.
                            Dim dtBaslangic As New Date(627667488000000000)
                            dtBaslangic = dtBaslangic.AddDays(BitConverter.ToUInt16(Veri, 2))
                            Deger = dtBaslangic.ToShortDateString
                            YeniByt = YeniByt + 4
                        End If
                    End If
                End If

RowDecoded:

                DataGridView2.Rows(RowNo_).HeaderCell.Value = QueryNo.ToString

                ' QueryNo restarts after the last row, so header numbers count from 0 again.
                If (DataGridView2.RowCount - 1) = RowNo_ Then
                    QueryNo = 0

                End If
                If Err_ = False Then
                    LastGoodValueTime(RowNo_) = Now()

                    ' A value is stored and raised only when it changed, or when an earlier error
                    ' on this row set ReadValueBlok, which forces the next good read through even
                    ' if unchanged.
                    If DataGridView2.Rows(RowNo_).Cells(6).Value <> Deger Or ReadValueBlok(RowNo_) = True Then



                        ' While a write is pending for this row, the read value is neither stored
                        ' nor raised. A finished slot is released by setting YazRowNo to -1.
                        If YazVar(YazSıra) = True Then
                            Tmp_ = Array.IndexOf(YazRowNo, RowNo_)
                            If (Tmp_ > -1) Then
                                If YazVar(Tmp_) = True Then
                                    GoTo ShowRow
                                Else
                                    YazRowNo(Tmp_) = -1
                                End If
                            End If
                        End If


                        DataGridView2.Rows(RowNo_).Cells(6).Value = Deger
                        RaiseEvent ReadValue_(Me, RowNo_, Deger)
                        ReadValueBlok(RowNo_) = False
                    End If
                Else

                    RaiseEvent ReadErr_(Me, RowNo_)
                    ReadValueBlok(RowNo_) = True
                    ConFault = True

                    If BadCount.Text < 2000000000 Then
                        BadCount.Text = Val(BadCount.Text) + 1
                    Else
                        BadCount.Text = 0
                    End If
                End If

ShowRow:
                ' Senkron maps a DataGridView2 row to the displayed DataGridView1 row, or -1 if
                ' that row is not shown. Salmon marks a failed read and is cleared on the next
                ' good one.
                If SenkronBlok = False Then
                    If Senkron(RowNo_) > -1 Then
                        DataGridView1.Rows(Senkron(RowNo_)).Cells(3).Value = Deger
                        DataGridView1.Rows(Senkron(RowNo_)).HeaderCell.Value = DataGridView2.Rows(RowNo_).HeaderCell.Value.ToString

                        If Err_ = False Then
                            If DataGridView1.Rows(Senkron(RowNo_)).DefaultCellStyle.BackColor = Color.Salmon Then
                                DataGridView1.Rows(Senkron(RowNo_)).DefaultCellStyle.BackColor = Color.White
                            End If

                        Else
                            DataGridView1.Rows(Senkron(RowNo_)).DefaultCellStyle.BackColor = Color.Salmon
                        End If

                    End If
                End If


                ' The loop ends at the last row or once BeklenenByt_ bytes have been consumed,
                ' whichever comes first.
                RowNo_ = RowNo_ + 1
                If DataGridView2.RowCount - 1 < RowNo_ Then Exit Do
            Loop While YeniByt < BeklenenByt_

            GroupCyc() : QueryNo = QueryNo + 1

        End If


    End Sub

    ''' <summary>
    ''' Resets the good counter. The file checks below run at most once per control instance,
    ''' because GoodCount.Tag is set on the first pass and is never cleared here.
    ''' </summary>
    Private Sub ClearCounter()
        GoodCount.Text = 0
        If System.IO.File.Exists(FileName_) = True Then

            Dim dataFileInfo As New FileInfo(FileName_)


            ' Only when FileName_ was created more than 51 days ago and WinTr.exe in the assembly
            ' folder was last written more than one day after DerlemeZaman: TimeOutCnt is zeroed
            ' and AutoStart_ is turned off, so ConOff no longer arms ReStart.
            If dataFileInfo.CreationTime < Now.AddDays(-51) Then
                If GoodCount.Tag Is Nothing Then

                    If System.IO.File.Exists(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\WinTr.exe") = True Then
                        Dim fileInfo1 As New FileInfo(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\WinTr.exe")
                        Dim SonGüncel As DateTime = fileInfo1.LastWriteTime

                        If (SonGüncel.AddDays(-1) > DerlemeZaman) Then
                            TimeOutCnt = 0

                            AutoStart_ = False

                        End If
                    End If

                    GoodCount.Tag = "0"
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Chooses where the next poll starts. It acts only when RowNo_ sits on a group's first row;
    ''' otherwise RowNo_ continues inside the current group.
    ''' </summary>
    Private Sub GroupCyc()
        Dim MaxOp As Boolean
        On Error Resume Next
        If RowNo_ > DataGridView2.RowCount - 1 Then RowNo_ = 0
        Dim cnt As Integer

        For cnt = 0 To GroupCnt - 1
            If RowNo_ = GroupFirstRow(cnt) Then
                GroupCycCnt = GroupCycCnt + 1
                GoTo NextGroup
            End If
        Next
        Exit Sub
NextGroup:
        Dim Group_Sec As String

        Do
            If GroupCycCnt > GroupCnt - 1 Then
                GroupCycCnt = 0
                QueryNo = 0
            End If

            ' The group's cycle setting is everything from the seventh character of Cells(2) on.
            Group_Sec = DataGridView2.Rows(GroupFirstRow(GroupCycCnt)).Cells(2).Value
            ' A group is polled when its counter has reached its cycle setting and GroupEnable is
            ' False. Once MaxOp is set, GroupEnable is ignored, so a fully blocked set of groups
            ' still ends the loop.
            If GroupCycle(GroupCycCnt) >= Mid(Group_Sec, 7, Group_Sec.Length - 6) And (GroupEnable(GroupCycCnt) = False Or MaxOp = True) Then
                GroupCycle(GroupCycCnt) = 1
                RowNo_ = GroupFirstRow(GroupCycCnt)
                Exit Do
            Else
                GroupCycle(GroupCycCnt) = GroupCycle(GroupCycCnt) + 1
            End If
            GroupCycCnt = GroupCycCnt + 1
            cnt = cnt + 1
            If cnt > GroupCnt - 1 Then
                MaxOp = True
            End If
        Loop

    End Sub


    Private Sub ReStart_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReStart.Tick

        ' Disabled first so one arming gives one reconnect attempt. ConOff re-arms it only when
        ' AutoStart_ is set.
        ReStart.Enabled = False
        MpiConnect()

    End Sub

    ''' <summary>
    ''' Node levels are 0 network, 1 station and 2 group. A click on empty space leaves SelectedNode
    ''' as Nothing, which the Catch turns into SelectNode 0.
    ''' </summary>
    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseUp
        RaiseEvent MouseUp(Me, e)

        CycleSec.BackColor = Color.White
        NameSec.BackColor = Color.White
        StationAdr.BackColor = Color.White
        StationName.BackColor = Color.White

        TreeView1.SelectedNode = TreeView1.GetNodeAt(e.X, e.Y)

        Dim strArray() As String

        Dim NodeText As String
        Try
            If TreeView1.Nodes.Count > 0 Then
                NodeText = TreeView1.SelectedNode.Text
                SelectNode = TreeView1.SelectedNode.Level
            End If
        Catch ex As Exception
            SelectNode = 0

            Exit Sub

        End Try
        ' The context menu acts only while disconnected.
        If e.Button = Windows.Forms.MouseButtons.Right And Connect.Enabled = True Then
            AddToolStripMenuItem.Enabled = False
            AdressToolStripMenuItem.Enabled = False
            NameToolStripMenuItem.Enabled = False
            DEleToolStripMenuItem.Enabled = False
            AddGroup.Enabled = False
            CycleAc.Enabled = False
            NameAc.Enabled = False
            DeleteGroup.Enabled = False
            PropertiesNet.Enabled = False
            DeleteNet.Enabled = False

            Network.Visible = False
            StationToolStripMenuItem.Visible = False
            Group.Visible = False
            If TreeView1.Nodes.Count < 1 Then
                Network.Visible = True
                AddNet.Enabled = True
                If GroupMenuEnb = True Then GroupMenu.Show(Control.MousePosition)
                Exit Sub
            Else
                AddNet.Enabled = False
            End If
            If TreeView1.SelectedNode.Level = 0 Then
                Network.Visible = True
                StationToolStripMenuItem.Visible = True
                ' A station can be added only while the first network has none.
                If TreeView1.Nodes(0).Nodes.Count < 1 Then AddToolStripMenuItem.Enabled = True
                PropertiesNet.Enabled = True
                DeleteNet.Enabled = True
            End If

            If TreeView1.SelectedNode.Level = 1 Then
                StationToolStripMenuItem.Visible = True
                Group.Visible = True
                ' At most 126 groups under the first station.
                If TreeView1.Nodes(0).Nodes(0).Nodes.Count < 127 Then AddGroup.Enabled = True
                AdressToolStripMenuItem.Enabled = True
                NameToolStripMenuItem.Enabled = True
                DEleToolStripMenuItem.Enabled = True
                ' Station text is split at the apostrophe. The address is the second part from its
                ' eighth character on.
                strArray = Split(NodeText, "'")
                StationAdr.Text = Mid(strArray(1), 8, strArray(1).Length - 7)
                StationName.Text = strArray(0)
            End If

            If TreeView1.SelectedNode.Level = 2 Then
                Group.Visible = True
                DeleteGroup.Enabled = True
                CycleAc.Enabled = True
                NameAc.Enabled = True
                strArray = Split(NodeText, "'")
                CycleSec.Text = Mid(strArray(1), 7, strArray(1).Length - 6)
                NameSec.Text = strArray(0)
            End If
            If GroupMenuEnb = True Then GroupMenu.Show(Control.MousePosition)
        End If


        If TreeView1.Nodes.Count < 1 Then Exit Sub

        ' While connected, the previous node's grid is not read back.
        If Connect.Enabled = False Then GoTo FillGrid
        Dim I, J, K As Integer
        For I = 0 To TreeView1.Nodes.Count - 1
            For J = 0 To TreeView1.Nodes(I).Nodes.Count - 1
                For K = 0 To TreeView1.Nodes(I).Nodes(J).Nodes.Count - 1

                    ' GroupGotur is called when the previous node was a group; otherwise
                    ' ValueGotur is called.
                    If TreeView1.Nodes(I).Nodes(J).Nodes(K).Text = NodeOld_ Then
                        GroupGotur(NodeOld_)

                        GoTo FillGrid
                    End If
                Next
            Next
        Next
        ValueGotur()

FillGrid:

        DataGridView1.Rows.Clear()

        If TreeView1.SelectedNode.Level = 0 Then

            DataGridView1.Columns(0).ReadOnly = True
            DataGridView1.Columns(1).ReadOnly = True
            DataGridView1.Columns(2).ReadOnly = True
            DataGridView1.AllowUserToAddRows = False
            DataGridView1.AllowUserToDeleteRows = False
            NetworkGetir()
        End If

        If TreeView1.SelectedNode.Level = 1 Then
            DataGridView1.Columns(0).ReadOnly = True
            DataGridView1.Columns(1).ReadOnly = True
            DataGridView1.Columns(2).ReadOnly = True
            DataGridView1.AllowUserToAddRows = False
            DataGridView1.AllowUserToDeleteRows = False
            StationGetir(TreeView1.SelectedNode.Text)
        End If
        If TreeView1.SelectedNode.Level = 2 Then
            If Connect.Enabled = True Then
                DataGridView1.Columns(0).ReadOnly = False
                DataGridView1.Columns(1).ReadOnly = False
                DataGridView1.Columns(2).ReadOnly = False
                DataGridView1.AllowUserToAddRows = True
                DataGridView1.AllowUserToDeleteRows = True
            Else
                DataGridView1.Columns(0).ReadOnly = True
                DataGridView1.Columns(1).ReadOnly = True
                DataGridView1.Columns(2).ReadOnly = True
                DataGridView1.AllowUserToAddRows = False
                DataGridView1.AllowUserToDeleteRows = False
            End If
            GroupGetir(TreeView1.SelectedNode.Text)
        End If

        NodeOld_ = TreeView1.SelectedNode.Text

    End Sub

    Private Sub NetworkGetir()
        Dim Satir As Byte = 1
        Dim cnt As Integer


        ' With AllowUserToAddRows on, the last row is the new-row placeholder, so the added row is
        ' second from the end.
        If DataGridView1.AllowUserToAddRows Then Satir = 2
        For cnt = 0 To DataGridView2.RowCount - 1
            DataGridView1.Rows.Add()
            DataGridView1.Rows(DataGridView1.RowCount - Satir).Cells(0).Value = DataGridView2.Rows(cnt).Cells(3).Value
            DataGridView1.Rows(DataGridView1.RowCount - Satir).Cells(1).Value = DataGridView2.Rows(cnt).Cells(4).Value
            DataGridView1.Rows(DataGridView1.RowCount - Satir).Cells(2).Value = DataGridView2.Rows(cnt).Cells(5).Value
            DataGridView1.Rows(DataGridView1.RowCount - Satir).Cells(3).Value = DataGridView2.Rows(cnt).Cells(6).Value
            DataGridView1.Rows(DataGridView1.RowCount - Satir).Cells(4).Value = DataGridView2.Rows(cnt).Cells(7).Value

            DataGridView1.Rows(DataGridView1.RowCount - Satir).Cells(0).ErrorText = DataGridView2.Rows(cnt).Cells(3).ErrorText
            DataGridView1.Rows(DataGridView1.RowCount - Satir).Cells(1).ErrorText = DataGridView2.Rows(cnt).Cells(4).ErrorText
            DataGridView1.Rows(DataGridView1.RowCount - Satir).Cells(2).ErrorText = DataGridView2.Rows(cnt).Cells(5).ErrorText
            DataGridView1.Rows(DataGridView1.RowCount - Satir).Cells(4).ErrorText = DataGridView2.Rows(cnt).Cells(7).ErrorText

        Next

        ' While connected, SenkronYap is called after the grid is filled.
        If Connect.Enabled = False Then
            SenkronYap()
        End If

    End Sub
End Class
