' Host-facing properties and functions that read and change the control's connection settings,
' group cycles and tag lists, keeping backing fields, the TreeView1 node texts and the
' DataGridView2 rows in step. Connection settings are mirrored into the root node text after an
' apostrophe as comma fields: PcAdress, PcBaudrate, PcPort, PollTime and PlcBaudrate. Grid rows
' hold station text in column 0, group name in column 1 and "Cycle n" text in column 2, and the
' list builders parse these texts. Layout properties resize SplitContainer1 around a 25-pixel tool
' strip and a 22-pixel status strip.
Imports System.Math
Imports Microsoft.VisualBasic

Partial Public Class MpiServer
    Inherits System.Windows.Forms.UserControl

#Region "PROPERTIES"
    Property ComPort_() As String
        Get
            Return PcPort
        End Get
        Set(ByVal value As String)
            ' Writes are dropped while Connect is disabled, and also when the tree has no root
            ' node, so the field and the node text never disagree.
            If Connect.Enabled = False Then Exit Property
            If TreeView1.Nodes.Count > 0 Then
                PcPort = value
                ' Example: address 0, baud 19200, port COM1, poll 100 and PLC baud 187500 give
                ' "Mpi Net.'0,19200,COM1,100,187500," with a trailing comma.
                TreeView1.Nodes(0).Text = "Mpi Net.'" & PcAdress & "," & PcBaudrate & "," & PcPort & "," & PollTime & "," & PlcBaudrate & ","
            End If
        End Set
    End Property

    Property PollInterval_() As UInt16
        Get
            Return PollTime
        End Get
        Set(ByVal value As UInt16)
            ' Unlike the other connection setters, this one does not check Connect.Enabled.
            If TreeView1.Nodes.Count > 0 Then
                PollTime = value
                TreeView1.Nodes(0).Text = "Mpi Net.'" & PcAdress & "," & PcBaudrate & "," & PcPort & "," & PollTime & "," & PlcBaudrate & ","
            End If
        End Set
    End Property

    Property PlcBaudrate_() As UInt32
        Get
            Return PlcBaudrate
        End Get
        Set(ByVal value As UInt32)
            If Connect.Enabled = False Then Exit Property
            If TreeView1.Nodes.Count > 0 Then
                PlcBaudrate = value
                TreeView1.Nodes(0).Text = "Mpi Net.'" & PcAdress & "," & PcBaudrate & "," & PcPort & "," & PollTime & "," & PlcBaudrate & ","
            End If
        End Set
    End Property

    Property StationAdress_() As UInt16
        Get
            Return PlcAdress
        End Get
        Set(ByVal value As UInt16)
            Dim Deger() As String
            Dim Deger1() As String

            If Connect.Enabled = False Then Exit Property
            If TreeView1.Nodes.Count > 0 Then
                If TreeView1.Nodes(0).Nodes.Count > 0 Then

                    ' Index 1 after the apostrophe split is the comma list, so Deger1(0) is the
                    ' first field written by the connection setters; an equal value leaves
                    ' everything unchanged.
                    Deger = Split(TreeView1.Nodes(0).Text, "'") 'Adres no, Baudrate, Port
                    Deger1 = Split(Deger(1), ",")
                    If Deger1(0) = value Then
                        Exit Property
                    End If

                    PlcAdress = value
                    ' The station's tag rows are keyed by its text, so they follow it.
                    For nw As Integer = 0 To DataGridView2.RowCount - 1
                        ' This must run before the station node is renamed, because rows are
                        ' matched against the node's old text.
                        If DataGridView2.Rows(nw).Cells(0).Value = TreeView1.Nodes(0).Nodes(0).Text Then DataGridView2.Rows(nw).Cells(0).Value = "Station 1" & "'" & "Adress " & PlcAdress
                    Next
                    TreeView1.Nodes(0).Nodes(0).Text = "Station 1" & "'" & "Adress " & PlcAdress
                End If


            End If
        End Set
    End Property

    Function TagList_() As Object
        Dim s(,) As String
        On Error Resume Next
        ' And does not short-circuit, so SelectedNode is read even when Connect is disabled; with
        ' no selection the error is skipped by On Error Resume Next.
        If TreeView1.SelectedNode.Level = 2 And Connect.Enabled = True Then GroupGotur(TreeView1.SelectedNode.Text)

        ' The array is column-major: s(column, row). Three grid rows give s(6, 2), which is 21
        ' cells.
        ReDim s(6, DataGridView2.RowCount - 1)

        For i As Integer = 0 To DataGridView2.RowCount - 1
            s(0, i) = DataGridView2.Rows(i).Cells(0).Value
            s(1, i) = DataGridView2.Rows(i).Cells(1).Value
            s(2, i) = DataGridView2.Rows(i).Cells(2).Value
            s(3, i) = DataGridView2.Rows(i).Cells(3).Value
            s(4, i) = DataGridView2.Rows(i).Cells(4).Value
            s(5, i) = DataGridView2.Rows(i).Cells(5).Value
            s(6, i) = DataGridView2.Rows(i).Cells(6).Value
        Next

        Return s

    End Function


    Function TagListErr_() As Object
        On Error Resume Next
        ' While Connect is enabled the grid is not inspected and the result is always True.
        If Connect.Enabled = True Then Return True

        If TreeView1.SelectedNode.Level = 2 Then GroupGotur(TreeView1.SelectedNode.Text)
        For i As Integer = 0 To DataGridView2.RowCount - 1
            ' Any error text in columns 3 to 5 of any row makes the whole list count as failed.
            If DataGridView2.Rows(i).Cells(3).ErrorText <> "" Then Return False
            If DataGridView2.Rows(i).Cells(4).ErrorText <> "" Then Return False
            If DataGridView2.Rows(i).Cells(5).ErrorText <> "" Then Return False
        Next
        Return True

    End Function


    Sub NotAvailableTagName(ByVal TagName As System.Array)
        ' Only the reference passed in is kept; nothing is validated here.
        NotAvaTagName = TagName
    End Sub

    Property GroupCycle_(ByVal GroupName As String) As UInt16
        Get
            For nw As Integer = 0 To DataGridView2.RowCount - 1
                If GroupName = DataGridView2.Rows(nw).Cells(1).Value Then
                    ' "Cycle " is six characters, so "Cycle 250" gives Mid(text, 7, 3) = "250",
                    ' converted to 250. The first matching row wins, and 0 means the group was not
                    ' found.
                    Return Mid(DataGridView2.Rows(nw).Cells(2).Value, 7, DataGridView2.Rows(nw).Cells(2).Value.ToString.Length - 6)
                End If
            Next
            Return 0
        End Get
        Set(ByVal value As UInt16)
            ' Clamps to 1..10000, so 0 is stored as 1 and 20000 as 10000.
            If value < 1 Then value = 1
            If value > 10000 Then value = 10000

            For nw As Integer = 0 To DataGridView2.RowCount - 1
                If GroupName = DataGridView2.Rows(nw).Cells(1).Value Then
                    DataGridView2.Rows(nw).Cells(2).Value = "Cycle " & value
                End If
            Next

            If TreeView1.Nodes.Count > 0 Then
                If TreeView1.Nodes(0).Nodes.Count > 0 Then
                    Dim Deger() As String
                    ' Only groups under the first station node are renamed; the part before the
                    ' apostrophe is the group name.
                    For nw As Integer = 0 To TreeView1.Nodes(0).Nodes(0).Nodes.Count - 1
                        Deger = Split(TreeView1.Nodes(0).Nodes(0).Nodes(nw).Text, "'")
                        If GroupName = Deger(0) Then
                            TreeView1.Nodes(0).Nodes(0).Nodes(nw).Text = GroupName & "'" & "Cycle " & value

                        End If
                    Next
                End If
            End If
        End Set
    End Property


    Property GroupEnable_(ByVal Name As String) As Boolean
        Get

            ' GroupEnable holds the inverse of this property: a stored True reads as False. An
            ' unknown name reads as False.
            Dim GroupNo As Integer = Array.IndexOf(GroupName, Name)
            If GroupNo > -1 Then
                If GroupEnable(GroupNo) = True Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            Dim GroupNo As Integer = Array.IndexOf(GroupName, Name)
            If GroupNo > -1 Then
                ' The stored flag is negated to keep that inverse sense, and unknown names are
                ' ignored.
                If value = True Then
                    GroupEnable(GroupNo) = False
                Else
                    GroupEnable(GroupNo) = True
                End If
            End If
        End Set
    End Property


    Function CreateGroupList() As Object
        On Error Resume Next
        Dim List(-1) As String
        Dim CheckValue As String = ""
        Dim GetValue As String
        Dim Deger1() As String
        Dim Deger2() As String

        ' Each row yields "station,group,cycle", such as "Station 1,G1,250" from station text
        ' "Station 1'Adress 2", group G1 and "Cycle 250".
        For i As Integer = 0 To DataGridView2.RowCount - 1
            Deger1 = Split(DataGridView2.Rows(i).Cells(2).Value, " ")
            Deger2 = Split(DataGridView2.Rows(i).Cells(0).Value, "'")
            GetValue = Deger2(0) & "," & DataGridView2.Rows(i).Cells(1).Value & "," & Deger1(1)
            ' Only a value equal to the previous row's is skipped, so a group repeated in
            ' non-adjacent rows appears again.
            If CheckValue <> GetValue Then
                ' The list starts empty as List(-1) and grows by one slot per entry.
                ReDim Preserve List(List.Length)
                List(List.Length - 1) = GetValue
                CheckValue = GetValue
            End If
        Next

        Return List
    End Function


    Function CreateGroupListValue() As Object
        On Error Resume Next
        Dim List(-1) As UInt16
        Dim CheckValue As String = ""
        Dim GetValue As String
        Dim Deger2() As String

        For i As Integer = 0 To DataGridView2.RowCount - 1
            ' The key uses the full station text plus the group name, while the stored value is
            ' only the cycle number.
            GetValue = DataGridView2.Rows(i).Cells(0).Value & "," & DataGridView2.Rows(i).Cells(1).Value
            If CheckValue <> GetValue Then
                Deger2 = Split(DataGridView2.Rows(i).Cells(2).Value, " ")
                ReDim Preserve List(List.Length)
                ' The text after the space, such as "250" from "Cycle 250", is converted to
                ' UInt16.
                List(List.Length - 1) = Deger2(1)
                CheckValue = GetValue
            End If
        Next

        Return List
    End Function


    Property FileMenu_() As Boolean
        Get
            ' The getter reflects only NewButton, though the setter shows or hides all five items
            ' together.
            Return NewButton.Visible
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                NewButton.Visible = True
                OpenButton.Visible = True
                SaveButton.Visible = True
                SaveAs.Visible = True
                ToolStripSeparator3.Visible = True
            Else
                NewButton.Visible = False
                OpenButton.Visible = False
                SaveButton.Visible = False
                SaveAs.Visible = False
                ToolStripSeparator3.Visible = False
            End If

        End Set
    End Property


    Property ConnectButton_() As Boolean
        Get
            Return Connect.Visible
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Connect.Visible = True
                DisConnect.Visible = True
            Else
                Connect.Visible = False
                DisConnect.Visible = False
            End If
        End Set
    End Property


    Property ToolStrip_() As Boolean
        Get
            Return ToolStrip1.Visible
        End Get
        Set(ByVal value As Boolean)
            ToolStrip1.Visible = value
            Dim Yeri As Point
            If value = False Then
                ' Yeri is still (0,0) here, so the split container moves to the top edge.
                SplitContainer1.Location = Yeri
                If StatusStrip1.Visible = True Then
                    SplitContainer1.Height = Me.Height - 22
                Else
                    SplitContainer1.Height = Me.Height
                End If
            Else
                If StatusStrip1.Visible = True Then
                    ' With the control 400 high and both strips visible, the height becomes 353.
                    SplitContainer1.Height = Me.Height - 25 - 22
                Else
                    SplitContainer1.Height = Me.Height - 25
                End If
                Yeri.Y = 25
                SplitContainer1.Location = Yeri
            End If
        End Set
    End Property

    Property StatusStrip_() As Boolean
        Get
            Return StatusStrip1.Visible
        End Get
        Set(ByVal value As Boolean)
            ' Only the height changes; the top stays where ToolStrip_ last placed it.
            StatusStrip1.Visible = value
            If value = False Then
                If ToolStrip1.Visible = True Then
                    SplitContainer1.Height = Me.Height - 25
                Else
                    SplitContainer1.Height = Me.Height
                End If
            Else
                If ToolStrip1.Visible = True Then
                    SplitContainer1.Height = Me.Height - 22 - 25
                Else
                    SplitContainer1.Height = Me.Height - 22
                End If
            End If
        End Set
    End Property

    Property TreeviewMenu_() As Boolean
        Get
            Return GroupMenuEnb
        End Get
        Set(ByVal value As Boolean)
            ' Setting the flag only stores it and does not touch any control in these members.
            GroupMenuEnb = value

        End Set
    End Property

    Property DataGridMenu_() As Boolean
        Get
            Return DataGridMenuEnb
        End Get
        Set(ByVal value As Boolean)
            DataGridMenuEnb = value
        End Set
    End Property

#End Region

    Function PlcErrorList_() As Object
        On Error Resume Next
        Dim List(0) As String
        Dim Deger() As String

        ' A Salmon root node marks the error state read here; without a root node the error is
        ' skipped and element 0 stays Nothing.
        If TreeView1.Nodes(0).BackColor = Color.Salmon Then

            Deger = Split(TreeView1.Nodes(0).Text, ",")
            ' The text before the first comma is taken, for example "Mpi Net.'0".
            List(0) = Deger(0)

        End If

        Return List
    End Function

    ''' <summary>
    ''' These signatures are used for the control's events; tag events identify the tag by a UInt32
    ''' id, and read values arrive as strings.
    ''' </summary>
    Public Delegate Sub Connected_EventHandler(ByVal sender As Object, ByVal Status As Boolean)
    Public Delegate Sub GenericErr_EventHandler(ByVal sender As Object, ByVal Message As String)
    Public Delegate Sub KeyDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Delegate Sub MouseDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub MouseMoveEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub MouseUpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Delegate Sub ReadErr_EventHandler(ByVal sender As Object, ByVal TagId As UInt32)
    Public Delegate Sub ReadValue_EventHandler(ByVal sender As Object, ByVal TagId As UInt32, ByVal Value As String)
    Public Delegate Sub SetErr_EventHandler(ByVal sender As Object, ByVal TagId As UInt32)
    Public Delegate Sub TimeOut_EventHandler(ByVal sender As Object)

End Class
