' Edits a three-level tree of MPI nets, stations and groups, and keeps a grid of tag rows in step
' with it. Each node keeps its settings in its own text, with fields after an apostrophe: nets
' read "Mpi Net.'address,…,port,…,…", stations "name'Adress N" and groups "name'Cycle N".
' DataGridView2 holds every tag row, keyed by the full station node text in column 0, the group
' name in column 1 and the cycle text in column 2. DataGridView1 shows the rows of the selected
' node. Editors rewrite node text and then re-key the matching DataGridView2 rows by way of
' NodeOld_, which must still hold the old text when that happens.
Imports System
Imports System.Threading.Thread
Imports System.IO.Ports.SerialPort
Imports System.Drawing
Partial Public Class MpiServer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Copies every DataGridView2 row whose column 0 equals the given station text into
    ''' DataGridView1, moving source columns 3 to 7 into target columns 0 to 4. Error texts come
    ''' across for every column except target column 3.
    ''' </summary>
    Private Sub StationGetir(ByVal StationName As String)
        Dim i As Integer, v As Integer = 1
        ' When user adds are allowed, the grid's last row is the blank new-row placeholder, so the
        ' row just added sits at RowCount - 2 rather than RowCount - 1.
        If DataGridView1.AllowUserToAddRows = True Then v = 2
        For i = 0 To DataGridView2.RowCount - 1
            If StationName = DataGridView2.Rows(i).Cells(0).Value Then
                DataGridView1.Rows.Add()
                DataGridView1.Rows(DataGridView1.RowCount - v).Cells(0).Value = DataGridView2.Rows(i).Cells(3).Value
                DataGridView1.Rows(DataGridView1.RowCount - v).Cells(1).Value = DataGridView2.Rows(i).Cells(4).Value
                DataGridView1.Rows(DataGridView1.RowCount - v).Cells(2).Value = DataGridView2.Rows(i).Cells(5).Value
                DataGridView1.Rows(DataGridView1.RowCount - v).Cells(3).Value = DataGridView2.Rows(i).Cells(6).Value
                DataGridView1.Rows(DataGridView1.RowCount - v).Cells(4).Value = DataGridView2.Rows(i).Cells(7).Value


                DataGridView1.Rows(DataGridView1.RowCount - v).Cells(0).ErrorText = DataGridView2.Rows(i).Cells(3).ErrorText
                DataGridView1.Rows(DataGridView1.RowCount - v).Cells(1).ErrorText = DataGridView2.Rows(i).Cells(4).ErrorText
                DataGridView1.Rows(DataGridView1.RowCount - v).Cells(2).ErrorText = DataGridView2.Rows(i).Cells(5).ErrorText
                DataGridView1.Rows(DataGridView1.RowCount - v).Cells(4).ErrorText = DataGridView2.Rows(i).Cells(7).ErrorText

            End If
        Next
        ' SenkronYap is called only while the Connect control is disabled.
        If Connect.Enabled = False Then SenkronYap()
    End Sub

    ''' <summary>
    ''' Writes DataGridView1 column 3 back into DataGridView2 column 6. Rows are paired by value:
    ''' DataGridView1 column 1 is matched against DataGridView2 column 4, which is the mapping
    ''' StationGetir uses.
    ''' </summary>
    Private Sub ValueGotur()
        Dim listele As New ArrayList, index%
        Dim i%
        For i = 0 To DataGridView2.RowCount - 1
            ' The list is filled in row order, so an index returned by IndexOf is also the
            ' DataGridView2 row index.
            listele.Add(DataGridView2.Rows(i).Cells(4).Value)
        Next

        For i = 0 To DataGridView1.RowCount - 1
            ' IndexOf returns the first match, so when column 4 holds the same value in several
            ' rows, only the first of them is updated.
            index = listele.IndexOf(DataGridView1.Rows(i).Cells(1).Value)
            If index > -1 Then
                DataGridView2.Rows(index).Cells(6).Value = DataGridView1.Rows(i).Cells(3).Value
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a new net node from the dialog's values. Unlike PropertiesNet, it doesn't check the
    ''' address against station addresses.
    ''' </summary>
    Private Sub AddNet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddNet.Click

        Acılıs()
        Me.Validate()

        NetProperties.ComboBox1.Items.Clear()
        Dim port, deger As String
        ' The port list is rebuilt from the serial ports present now, and the first port is
        ' preselected only when at least one exists.
        For Each port In System.IO.Ports.SerialPort.GetPortNames()
            NetProperties.ComboBox1.Items.Add(port)
        Next

        NetProperties.NumericUpDown1.Value = 0
        NetProperties.ComboBox2.SelectedIndex = 1

        If NetProperties.ComboBox1.Items.Count > 0 Then
            NetProperties.ComboBox1.SelectedIndex = 0
        End If

        NetProperties.NumericUpDown2.Value = 100
        NetProperties.ComboBox3.SelectedIndex = 1

        If NetProperties.ShowDialog() <> DialogResult.OK Then
            Exit Sub
        End If
        ' For example, address 0, port COM1 and a value of 100 give "Mpi
        ' Net.'0,<item>,COM1,100,<item>". PropertiesNet and the address search split this text on
        ' the apostrophe and then on commas.
        deger = "Mpi Net." & "'" & NetProperties.NumericUpDown1.Value & ","
        deger = deger & NetProperties.ComboBox2.SelectedItem & ","
        deger = deger & NetProperties.ComboBox1.SelectedItem & ","
        deger = deger & NetProperties.NumericUpDown2.Value & ","
        deger = deger & NetProperties.ComboBox3.SelectedItem
        TreeView1.Nodes.Add(deger)
        NetPropertDoldur()

    End Sub

    ''' <summary>
    ''' After confirmation, empties both grids and the whole tree and resets SelectNode to 0.
    ''' </summary>
    Private Sub DeleteNet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteNet.Click
        If MsgBox("If you want to clear all tag press ok.", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            DataGridView1.Rows.Clear()
            DataGridView2.Rows.Clear()
            TreeView1.Nodes.Clear()
            SelectNode = 0
        End If
    End Sub


    Private Sub PropertiesNet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertiesNet.Click
        Me.Validate()
        ' From here on any failing statement is skipped. For example, with no node selected or
        ' with no apostrophe in the text, the lines that read son are passed over rather than
        ' raising.
        On Error Resume Next
        Dim son() As String, okunan() As String, port$

        okunan = Split(TreeView1.SelectedNode.Text, "'")
        ' The fields after the apostrophe, split on commas, are, in order: address, the ComboBox2
        ' item, the port, the NumericUpDown2 value and the ComboBox3 item.
        son = Split(okunan(1), ",")
        NetProperties.ComboBox1.Items.Clear()

        For Each port In System.IO.Ports.SerialPort.GetPortNames()
            NetProperties.ComboBox1.Items.Add(port)
        Next


        NetProperties.NumericUpDown1.Value = son(0)
        NetProperties.ComboBox2.SelectedItem = son(1)
        If NetProperties.ComboBox1.Items.Count > 0 Then
            NetProperties.ComboBox1.SelectedItem = son(2)
        End If
        NetProperties.NumericUpDown2.Value = son(3)
        NetProperties.ComboBox3.SelectedItem = son(4)
        NetProperties.NumericUpDown1.BackColor = Color.White
        ' The dialog reopens until it is cancelled or NetAdrKontrol accepts the address. A
        ' rejected address is shown in salmon on the next showing.
        Do
            If NetProperties.ShowDialog() <> DialogResult.OK Then
                Exit Sub
            End If
            If NetAdrKontrol(NetProperties.NumericUpDown1.Value) = False Then
                NetProperties.NumericUpDown1.BackColor = Color.Salmon
            Else
                Exit Do
            End If
        Loop

        Dim name As String
        name = "Mpi Net." & "'" & NetProperties.NumericUpDown1.Value & ","
        name = name & NetProperties.ComboBox2.SelectedItem & ","
        name = name & NetProperties.ComboBox1.SelectedItem & ","
        name = name & NetProperties.NumericUpDown2.Value & ","
        name = name & NetProperties.ComboBox3.SelectedItem
        ' The node is rewritten only after an accepted OK. On cancel, Exit Sub leaves the old text
        ' in place.
        TreeView1.SelectedNode.Text = name
        NetPropertDoldur()
    End Sub

    ''' <summary>
    ''' Returns False when any station node in any net already uses the given address, and True
    ''' otherwise. Other nets' addresses aren't checked here.
    ''' </summary>
    Function NetAdrKontrol(ByVal isim As String)
        Dim ii As Integer, a As Integer, son() As String
        For ii = 0 To TreeView1.Nodes.Count - 1
            For a = 0 To TreeView1.Nodes(ii).Nodes.Count - 1
                ' Nodes whose text equals the selected node are skipped, so a node isn't compared
                ' with itself.
                If TreeView1.Nodes(ii).Nodes(a).Text <> TreeView1.SelectedNode.Text Then
                    son = Split(TreeView1.Nodes(ii).Nodes(a).Text, "'")
                    ' Mid from position 8 drops the 7 characters of "Adress ", so "Adress 5"
                    ' yields "5".
                    If isim = Mid(son(1), 8, son(1).Length - 7) Then
                        Return False
                    End If
                End If
            Next
        Next

        Return True
    End Function

    Private Sub AddToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddToolStripMenuItem.Click
        ' The station is always added under the first net, whatever node is selected.
        TreeView1.Nodes(0).Nodes.Add(StationNameBul)
        TreeView1.SelectedNode.Expand()
    End Sub

    ''' <summary>
    ''' Picks the lowest "Station N" name, counting from 1, that no station in any net uses, and
    ''' pairs it with the lowest free address. For example, with "Station 1" and "Station 3" in use,
    ''' it returns "Station 2'Adress &lt;n&gt;".
    ''' </summary>
    Function StationNameBul()
        Dim isimsayisi As Integer, name$, name_sonu$
        name_sonu = "Station "
' Each clash jumps back here with the next number and rescans every net from the start.
Basa:
        isimsayisi = isimsayisi + 1
        name = name_sonu & isimsayisi
        Dim ii As Integer, a As Integer, b() As String
        For ii = 0 To TreeView1.Nodes.Count - 1
            For a = 0 To TreeView1.Nodes(ii).Nodes.Count - 1
                b = Split(TreeView1.Nodes(ii).Nodes(a).Text, "'")
                If name = b(0) Then
                    GoTo Basa
                End If
            Next
        Next

        Return (name_sonu & isimsayisi) & "'" & "Adress " & StationAdrBul()
    End Function

    ''' <summary>
    ''' Returns the smallest whole number, starting at 0, that is neither a net's address nor a
    ''' station's address. For example, with a net at 0 and a station at 1, it returns 2.
    ''' </summary>
    Function StationAdrBul()
        ' Starts at -1 so that the first increment below tests 0.
        Dim isimsayisi As Integer = -1
Basa:
        isimsayisi = isimsayisi + 1
        Dim ii As Integer, a As Integer, b() As String, c() As String
        For ii = 0 To TreeView1.Nodes.Count - 1
            b = Split(TreeView1.Nodes(ii).Text, "'")
            c = Split(b(1), ",")
            ' The first comma field of a net's text is its address, so net addresses are reserved
            ' as well.
            If c(0) = isimsayisi Then
                GoTo Basa
            End If
            For a = 0 To TreeView1.Nodes(ii).Nodes.Count - 1
                b = Split(TreeView1.Nodes(ii).Nodes(a).Text, "'")
                If isimsayisi = Mid(b(1), 8, b(1).Length - 7) Then
                    GoTo Basa
                End If
            Next
        Next

        Return isimsayisi
    End Function

    ''' <summary>
    ''' Deletes the selected station's tag rows from DataGridView2, then the station node, then
    ''' refreshes the view through NetworkGetir.
    ''' </summary>
    Private Sub DEleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DEleToolStripMenuItem.Click
        If MsgBox("If you want to delete station press ok.", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
            Dim ListDataGrid%(), b%, i%
            ' Sized one larger than the number of rows, so there is room even if every row belongs
            ' to the station.
            ReDim ListDataGrid(DataGridView2.RowCount)
            For i = 0 To DataGridView2.RowCount - 1
                If TreeView1.SelectedNode.Text = DataGridView2.Rows(i).Cells(0).Value Then
                    ListDataGrid(b) = i
                    b = b + 1
                End If
            Next
            ' b now indexes the last stored row. With no matches it becomes -1 and the removal
            ' loop doesn't run.
            b = b - 1
            ' Rows are removed from the highest index down, so the indices still to be removed
            ' stay valid.
            For i = 0 To b
                DataGridView2.Rows.Remove(DataGridView2.Rows(ListDataGrid(b - i)))
            Next
            TreeView1.SelectedNode.Remove()
            DataGridView1.Rows.Clear()
            NetworkGetir()
            SelectNode = 0
        End If
    End Sub

    Private Sub StationName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StationName.Click
        StationName.BackColor = Color.LemonChiffon
    End Sub

    ''' <summary>
    ''' Applies a new station name on Enter. A name rejected by karekter changes nothing, and a name
    ''' already used by another station turns the box salmon.
    ''' </summary>
    Private Sub StationName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles StationName.KeyDown
        If e.KeyData <> Keys.Enter Then
            Exit Sub
        End If
        If karekter(StationName.Text) = False Then
            Exit Sub
        End If
        If StationNameKontrol(StationName.Text) = False Then
            StationName.BackColor = Color.Salmon
            Exit Sub
        End If
        StationName.BackColor = Color.LightGreen
        Dim son() As String
        son = Split(TreeView1.SelectedNode.Text, "'")
        ' Only the part before the apostrophe is replaced, so the "Adress N" part is kept.
        TreeView1.SelectedNode.Text = StationName.Text & "'" & son(1)
        ' Runs while NodeOld_ still holds the old text, so the old key can be found in
        ' DataGridView2 column 0. NodeOld_ is updated only afterwards.
        IstasyonChange(TreeView1.SelectedNode.Text)
        NodeOld_ = TreeView1.SelectedNode.Text

    End Sub

    ''' <summary>
    ''' Same steps as the Enter handler, run when the box loses focus after validation.
    ''' </summary>
    Private Sub StationName_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles StationName.Validated
        If karekter(StationName.Text) = False Then
            Exit Sub
        End If
        If StationNameKontrol(StationName.Text) = False Then
            StationName.BackColor = Color.Salmon
            Exit Sub
        End If
        StationName.BackColor = Color.LightGreen
        Dim son() As String
        son = Split(TreeView1.SelectedNode.Text, "'")
        TreeView1.SelectedNode.Text = StationName.Text & "'" & son(1)
        IstasyonChange(TreeView1.SelectedNode.Text)
        NodeOld_ = TreeView1.SelectedNode.Text
    End Sub


    ''' <summary>
    ''' Returns False when another station in any net already has this name.
    ''' </summary>
    Function StationNameKontrol(ByVal isim As String)
        Dim son() As String
        son = Split(TreeView1.SelectedNode.Text, "'")
        ' Keeping the selected station's own current name counts as valid.
        If isim = son(0) Then
            Return True
        End If

        Dim ii%, a%

        For ii = 0 To TreeView1.Nodes.Count - 1
            For a = 0 To TreeView1.Nodes(ii).Nodes.Count - 1
                son = Split(TreeView1.Nodes(ii).Nodes(a).Text, "'")
                If isim = son(0) Then
                    Return False
                End If
            Next
        Next

        Return True
    End Function

    Private Sub StationAdr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StationAdr.Click
        StationAdr.BackColor = Color.LemonChiffon
    End Sub

    ''' <summary>
    ''' Applies a new station address on Enter, after a number check, a 0 to 255 range check and a
    ''' uniqueness check. Any failure stops before the node changes.
    ''' </summary>
    Private Sub StationAdr_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles StationAdr.KeyDown
        If e.KeyData <> Keys.Enter Then
            Exit Sub
        End If
        If integer_kontrol("Usigned int16", StationAdr.Text) = False Then
            Exit Sub
        End If
        ' The text is converted to a number for these comparisons. For example, 300 is rejected
        ' here even though it passed integer_kontrol.
        If StationAdr.Text < 0 Or StationAdr.Text > 255 Then
            StationAdr.BackColor = Color.Salmon
            Exit Sub
        End If
        If StationAdrKontrol(StationAdr.Text) = False Then
            StationAdr.BackColor = Color.Salmon
            Exit Sub
        End If
        StationAdr.BackColor = Color.LightGreen
        Dim son() As String
        son = Split(TreeView1.SelectedNode.Text, "'")
        ' For example, "Station 2'Adress 4" with 7 entered becomes "Station 2'Adress 7". The rows
        ' keyed by the old text are then renamed.
        TreeView1.SelectedNode.Text = son(0) & "'" & "Adress " & StationAdr.Text
        IstasyonChange(TreeView1.SelectedNode.Text)
        NodeOld_ = TreeView1.SelectedNode.Text
        NetPropertDoldur()
    End Sub

    Private Sub StationAdr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles StationAdr.Validated
        If integer_kontrol("Usigned int16", StationAdr.Text) = False Then
            Exit Sub
        End If
        If StationAdr.Text < 0 Or StationAdr.Text > 255 Then
            StationAdr.BackColor = Color.Salmon
            Exit Sub
        End If
        If StationAdrKontrol(StationAdr.Text) = False Then
            StationAdr.BackColor = Color.Salmon
            Exit Sub
        End If
        StationAdr.BackColor = Color.LightGreen
        Dim son() As String
        son = Split(TreeView1.SelectedNode.Text, "'")
        TreeView1.SelectedNode.Text = son(0) & "'" & "Adress " & StationAdr.Text
        IstasyonChange(TreeView1.SelectedNode.Text)
        NodeOld_ = TreeView1.SelectedNode.Text
        NetPropertDoldur()
    End Sub

    ''' <summary>
    ''' Rejects an address already used by any net or by any station other than the selected one.
    ''' </summary>
    Function StationAdrKontrol(ByVal isim As String)
        Dim ii As Integer, a As Integer, son() As String, son2() As String

        For ii = 0 To TreeView1.Nodes.Count - 1
            son = Split(TreeView1.Nodes(ii).Text, "'")
            son2 = Split(son(1), ",")
            If son2(0) = isim Then
                Return False
            End If
            For a = 0 To TreeView1.Nodes(ii).Nodes.Count - 1
                If TreeView1.Nodes(ii).Nodes(a).Text <> TreeView1.SelectedNode.Text Then
                    son = Split(TreeView1.Nodes(ii).Nodes(a).Text, "'")
                    If isim = Mid(son(1), 8, son(1).Length - 7) Then
                        Return False
                    End If
                End If
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Re-keys DataGridView2 rows from NodeOld_ to the new node text. Callers must update NodeOld_
    ''' only after this runs.
    ''' </summary>
    Private Sub IstasyonChange(ByVal name As String)
        For II = 0 To DataGridView2.RowCount - 1
            If NodeOld_ = DataGridView2.Rows(II).Cells(0).Value Then
                DataGridView2.Rows(II).Cells(0).Value = name
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds a group named by GroupNameBul, with cycle 1, under the station whose text equals the
    ''' selected node. If the selection is not a station, no node is added.
    ''' </summary>
    Private Sub AddGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddGroup.Click
        For ii = 0 To TreeView1.Nodes.Count - 1
            For a = 0 To TreeView1.Nodes(ii).Nodes.Count - 1
                If TreeView1.SelectedNode.Text = TreeView1.Nodes(ii).Nodes(a).Text Then
                    TreeView1.Nodes(ii).Nodes(a).Nodes.Add(GroupNameBul & "'" & "Cycle 1")
                End If
            Next
        Next
        TreeView1.SelectedNode.Expand()
    End Sub

    Private Sub DeleteGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteGroup.Click
        DataGridView1.Rows.Clear()
        ' The group's rows are dropped while its node text can still be read. After Remove the
        ' tree selects another node; when it selects none, the group's station is selected.
        GroupGotur(TreeView1.SelectedNode.Text)
        Dim Station As TreeNode = TreeView1.SelectedNode.Parent
        TreeView1.SelectedNode.Remove()
        If TreeView1.SelectedNode Is Nothing Then TreeView1.SelectedNode = Station
        ' When the selection has fallen back to a station, the grid switches to the station view:
        ' the first three columns are read-only, row adds and deletes are off, and it is refilled
        ' from DataGridView2.
        If TreeView1.SelectedNode.Level = 1 Then
            DataGridView1.Columns(0).ReadOnly = True
            DataGridView1.Columns(1).ReadOnly = True
            DataGridView1.Columns(2).ReadOnly = True
            DataGridView1.AllowUserToAddRows = False
            DataGridView1.AllowUserToDeleteRows = False
            ' AllowUserToAddRows has just been turned off, so StationGetir writes each added row
            ' at RowCount - 1.
            StationGetir(TreeView1.SelectedNode.Text)
            SelectNode = 1
        End If

    End Sub

    Private Sub CycleSec_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CycleSec.Click
        CycleSec.BackColor = Color.LemonChiffon
    End Sub

    ''' <summary>
    ''' Applies a new group cycle on Enter. The value must pass integer_kontrol and lie from 1 to
    ''' 10000, or the box turns salmon.
    ''' </summary>
    Private Sub CycleSec_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CycleSec.KeyDown
        If e.KeyData <> Keys.Enter Then
            Exit Sub
        End If
        If integer_kontrol("Usigned int16", CycleSec.Text) = False Then
            Exit Sub
        End If
        If CycleSec.Text < 1 Or CycleSec.Text > 10000 Then
            CycleSec.BackColor = Color.Salmon
            Exit Sub
        End If
        CycleSec.BackColor = Color.LightGreen
        ' Updates the stored rows first. Only the cycle part of the text changes, so the group
        ' name in NodeOld_ stays valid as the key.
        GroupCycChange()
        Dim isim() As String
        isim = Split(TreeView1.SelectedNode.Text, "'")
        ' For example, entering 250 turns "<name>'Cycle 1" into "<name>'Cycle 250".
        TreeView1.SelectedNode.Text = isim(0) & "'" & "Cycle " & CycleSec.Text
        NodeOld_ = TreeView1.SelectedNode.Text
    End Sub

    Private Sub CycleSec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles CycleSec.Validated
        If integer_kontrol("Usigned int16", CycleSec.Text) = False Then
            Exit Sub
        End If
        If CycleSec.Text < 1 Or CycleSec.Text > 10000 Then
            CycleSec.BackColor = Color.Salmon
            Exit Sub
        End If
        CycleSec.BackColor = Color.LightGreen
        GroupCycChange()
        Dim isim() As String
        isim = Split(TreeView1.SelectedNode.Text, "'")
        TreeView1.SelectedNode.Text = isim(0) & "'" & "Cycle " & CycleSec.Text
        NodeOld_ = TreeView1.SelectedNode.Text
    End Sub

    ''' <summary>
    ''' Rows are matched on the group name alone, the part of NodeOld_ before the apostrophe,
    ''' against column 1. Each match gets the new cycle text in column 2.
    ''' </summary>
    Private Sub GroupCycChange()
        Dim divName() As String = Split(NodeOld_, "'"), II%
        For II = 0 To DataGridView2.RowCount - 1
            If divName(0) = DataGridView2.Rows(II).Cells(1).Value Then
                DataGridView2.Rows(II).Cells(2).Value = "Cycle " & CycleSec.Text
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lemon chiffon marks a box as being edited, as for the other editable boxes.
    ''' </summary>
    Private Sub NameSec_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NameSec.Click
        NameSec.BackColor = Color.LemonChiffon
    End Sub

End Class
