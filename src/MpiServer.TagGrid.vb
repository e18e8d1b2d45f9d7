' Keeps two grids in step: DataGridView2 holds the tag rows of every group (group code, group key,
' the text after the apostrophe in the group name, then five tag fields in columns 3 to 7), while
' DataGridView1 shows the five fields of one group. GroupGetir copies a group's rows from
' DataGridView2 into DataGridView1. The menu and keyboard handlers edit DataGridView1, and Paste
' and Delete then call GroupGotur, which replaces that group's rows in DataGridView2 and calls
' TagDiz to reorder them by the tree under the first root of TreeView1. HataKontrol is called
' after inserts, cell edits, pastes and deletes. Time formats a millisecond count, and
' AdressDuzelt normalises an address string.
Partial Public Class MpiServer
    Inherits System.Windows.Forms.UserControl

    'Datagrid Kutu Konumu

    Function Time(ByVal TotalMiliSec As Integer)

        ' Splits a millisecond count into days, hours, minutes, seconds and milliseconds, joins
        ' them with AyracTime, puts a "." before the milliseconds and a leading "-" for negative
        ' input; no field is zero-padded. Example: 90061001 ms gives 1 day, 1 h, 1 min, 1 s and 1
        ' ms, so the seconds and milliseconds print as "1.1".
        Dim Days As Byte
        Dim Hours As Byte
        Dim Minutes As Byte
        Dim Seconds As Byte
        Dim Milliseconds As Short
        Dim IsNegative As Boolean

        If TotalMiliSec < 0 Then
            TotalMiliSec = TotalMiliSec * -1
            IsNegative = True
        End If
        ' The / operator gives a Double, and assigning it to a Byte rounds to nearest instead of
        ' truncating, so each unit is checked and lowered by one when rounding overshot.
        Days = TotalMiliSec / 86400000.0#
        If Days * 86400000 > TotalMiliSec Then
            Days = Days - 1
        End If
        ' Example: 5400000 ms / 3600000 = 1.5, which rounds to 2; 2 * 3600000 exceeds 5400000, so
        ' Hours drops to 1.
        Hours = (TotalMiliSec - Days * 86400000) / 3600000.0#
        If Hours * 3600000 + Days * 86400000 > TotalMiliSec Then
            Hours = Hours - 1
        End If
        Minutes = (TotalMiliSec - Hours * 3600000 - Days * 86400000) / 60000.0#
        If Minutes * 60000 + Hours * 3600000 + Days * 86400000 > TotalMiliSec Then
            Minutes = Minutes - 1
        End If
        Seconds = (TotalMiliSec - Minutes * 60000 - Hours * 3600000 - Days * 86400000) / 1000.0#
        If Seconds * 1000 + Minutes * 60000 + Hours * 3600000 + Days * 86400000 > TotalMiliSec Then
            Seconds = Seconds - 1
        End If
        ' What is left after whole days, hours, minutes and seconds is below 1000, so it fits a
        ' Short.
        Milliseconds = CShort(TotalMiliSec - Seconds * 1000 - Minutes * 60000 - Hours * 3600000 - Days * 86400000)

        If IsNegative = False Then
            Return CStr(Days) & AyracTime & CStr(Hours) & AyracTime & CStr(Minutes) & AyracTime & CStr(Seconds) & "." & CStr(Milliseconds)
        Else
            Return "-" & CStr(Days) & AyracTime & CStr(Hours) & AyracTime & CStr(Minutes) & AyracTime & CStr(Seconds) & "." & CStr(Milliseconds)
        End If


    End Function


    Private Sub GroupGetir(ByVal GroupName As String)

        Dim Bol() As String
        Dim t As Integer
        Dim SayiAz As Integer

        ' Only the text before the first apostrophe is the group key matched against column 1 of
        ' DataGridView2.
        Bol = Split(GroupName, "'")

        ' When the grid shows its blank new-row line, Rows.Add inserts above it, so the row just
        ' added is second from the end rather than last.
        If DataGridView1.AllowUserToAddRows = False Then
            SayiAz = 1
        Else
            SayiAz = 2
        End If

        ' Columns 3 to 7 of each matching DataGridView2 row become columns 0 to 4 here, with the
        ' error text of every copied column except column 6; rows are appended after any rows
        ' already in DataGridView1.
        For t = 0 To DataGridView2.RowCount - 1
            If Bol(0) = DataGridView2.Rows(t).Cells(1).Value Then
                DataGridView1.Rows.Add()
                DataGridView1.Rows(DataGridView1.RowCount - SayiAz).Cells(0).Value = DataGridView2.Rows(t).Cells(3).Value
                DataGridView1.Rows(DataGridView1.RowCount - SayiAz).Cells(1).Value = DataGridView2.Rows(t).Cells(4).Value
                DataGridView1.Rows(DataGridView1.RowCount - SayiAz).Cells(2).Value = DataGridView2.Rows(t).Cells(5).Value
                DataGridView1.Rows(DataGridView1.RowCount - SayiAz).Cells(3).Value = DataGridView2.Rows(t).Cells(6).Value
                DataGridView1.Rows(DataGridView1.RowCount - SayiAz).Cells(4).Value = DataGridView2.Rows(t).Cells(7).Value
                DataGridView1.Rows(DataGridView1.RowCount - SayiAz).Cells(0).ErrorText = DataGridView2.Rows(t).Cells(3).ErrorText
                DataGridView1.Rows(DataGridView1.RowCount - SayiAz).Cells(1).ErrorText = DataGridView2.Rows(t).Cells(4).ErrorText
                DataGridView1.Rows(DataGridView1.RowCount - SayiAz).Cells(2).ErrorText = DataGridView2.Rows(t).Cells(5).ErrorText
                DataGridView1.Rows(DataGridView1.RowCount - SayiAz).Cells(4).ErrorText = DataGridView2.Rows(t).Cells(7).ErrorText
            End If
        Next
        ' With Connect disabled the grid goes through SenkronYap; otherwise the copied rows are
        ' checked by HataKontrol.
        If Connect.Enabled = False Then
            SenkronYap()
        Else
            HataKontrol()
        End If
    End Sub

    Private Sub GroupGotur(ByVal GroupName As String)


        ' GrupKodu becomes the text of the second-level node whose child's text equals GroupName,
        ' searching under every root; the last match wins, and it stays Nothing when none matches.
        Dim GrupKodu As String
        Dim t As Integer
        Dim br As Integer
        Dim s() As String


        'TreeView'de Seçilen Grubun Kodunu Almak İçin
        For t = 0 To TreeView1.Nodes.Count - 1
            For a = 0 To TreeView1.Nodes(t).Nodes.Count - 1
                For i = 0 To TreeView1.Nodes(t).Nodes(a).Nodes.Count - 1
                    If GroupName = TreeView1.Nodes(t).Nodes(a).Nodes(i).Text Then
                        GrupKodu = TreeView1.Nodes(t).Nodes(a).Text
                    End If
                Next
            Next
        Next

        ' GroupName must contain an apostrophe: s(0) is the group key and s(1) goes to column 2,
        ' so a name without one makes s(1) out of range.
        s = Split(GroupName, "'")

        ' One slot per DataGridView2 row plus one, enough for the index of every row in the group.
        Dim tagname(DataGridView2.RowCount) As Integer

        'DatagridView2'de Grupta Olan Tag'ları Bulmak İçin
        For t = 0 To DataGridView2.RowCount - 1
            If s(0) = DataGridView2.Rows(t).Cells(1).Value Then
                tagname(br) = t
                br = br + 1
            End If
        Next
        ' br now indexes the last collected row, or is -1 when the group has no rows in
        ' DataGridView2.
        br = br - 1

        'DatagridView2'yi Temizlemek İçin
        For t = 0 To br - tagname.Rank + 1
            ' tagname.Rank is 1 for this one-dimensional array, so the loop runs br + 1 times and
            ' removes the collected rows from the highest index down, keeping the lower indices
            ' valid as rows disappear.
            DataGridView2.Rows.Remove(DataGridView2.Rows(tagname(br - t)))
        Next

        ' With no old rows the group is appended at the end; otherwise its new rows start where
        ' its first old row was.
        If br < 0 Then
            tagname(0) = DataGridView2.RowCount
        End If


        'DatagridView'da Değişikliği Datagridview2'ye Yazmak İçin
        If DataGridView1.AllowUserToAddRows = False Then
            ' br now sets the loop end: with 1 every row of DataGridView1 is copied, with 2 the
            ' last one, the blank new-row line, is left out.
            br = 1
        Else
            br = 2
        End If

        ' Each DataGridView1 row is inserted at tagname(0) + t, so the group's rows stay together
        ' and in grid order; column 6's error text is not copied.
        For t = 0 To DataGridView1.RowCount - br
            DataGridView2.Rows.Insert(tagname(0) + t)
            DataGridView2.Rows(tagname(0) + t).Cells(0).Value = GrupKodu
            DataGridView2.Rows(tagname(0) + t).Cells(1).Value = s(0)
            DataGridView2.Rows(tagname(0) + t).Cells(2).Value = s(1)
            DataGridView2.Rows(tagname(0) + t).Cells(3).Value = DataGridView1.Rows(t).Cells(0).Value
            DataGridView2.Rows(tagname(0) + t).Cells(4).Value = DataGridView1.Rows(t).Cells(1).Value
            DataGridView2.Rows(tagname(0) + t).Cells(5).Value = DataGridView1.Rows(t).Cells(2).Value
            DataGridView2.Rows(tagname(0) + t).Cells(6).Value = DataGridView1.Rows(t).Cells(3).Value
            DataGridView2.Rows(tagname(0) + t).Cells(7).Value = DataGridView1.Rows(t).Cells(4).Value
            DataGridView2.Rows(tagname(0) + t).Cells(3).ErrorText = DataGridView1.Rows(t).Cells(0).ErrorText
            DataGridView2.Rows(tagname(0) + t).Cells(4).ErrorText = DataGridView1.Rows(t).Cells(1).ErrorText
            DataGridView2.Rows(tagname(0) + t).Cells(5).ErrorText = DataGridView1.Rows(t).Cells(2).ErrorText
            DataGridView2.Rows(tagname(0) + t).Cells(7).ErrorText = DataGridView1.Rows(t).Cells(4).ErrorText
        Next

        ' TagDiz then reorders DataGridView2, which can move the rows just inserted.
        TagCount.Text = DataGridView2.RowCount

        'Songuları Diziyor
        TagDiz()
    End Sub

    'Sıralanan GroupName

    Private Sub TagDiz()

        ' Without a root node there is no order to follow, so DataGridView2 is left as it is.
        If TreeView1.Nodes.Count < 1 Then Exit Sub

        ' First index 0 to 7 holds the eight cell values of a row, 8 to 11 the error text of
        ' columns 3, 4, 5 and 7; second index is the output position.
        Dim TagDiz(11, DataGridView2.RowCount - 1) As String
        Dim t As Integer
        Dim s() As String
        Dim br As Integer


        'TagList'teki Tag Sırasına Datagridview2 deki Tag'ları Sıralamak İçin
        For t = 0 To TreeView1.Nodes(0).Nodes.Count - 1
            ' For each group node under the first root and each of its child nodes in turn, every
            ' DataGridView2 row whose column 0 equals the group node's text and whose column 1
            ' equals the child's text before its apostrophe is buffered.
            For i = 0 To TreeView1.Nodes(0).Nodes(t).Nodes.Count - 1
                For a = 0 To DataGridView2.RowCount - 1
                    If TreeView1.Nodes(0).Nodes(t).Text = DataGridView2.Rows(a).Cells(0).Value Then
                        s = Split(TreeView1.Nodes(0).Nodes(t).Nodes(i).Text, "'")
                        If s(0) = DataGridView2.Rows(a).Cells(1).Value Then
                            TagDiz(0, br) = DataGridView2.Rows(a).Cells(0).Value
                            TagDiz(1, br) = DataGridView2.Rows(a).Cells(1).Value
                            TagDiz(2, br) = DataGridView2.Rows(a).Cells(2).Value
                            TagDiz(3, br) = DataGridView2.Rows(a).Cells(3).Value
                            TagDiz(4, br) = DataGridView2.Rows(a).Cells(4).Value
                            TagDiz(5, br) = DataGridView2.Rows(a).Cells(5).Value
                            TagDiz(6, br) = DataGridView2.Rows(a).Cells(6).Value
                            TagDiz(7, br) = DataGridView2.Rows(a).Cells(7).Value
                            TagDiz(8, br) = DataGridView2.Rows(a).Cells(3).ErrorText
                            TagDiz(9, br) = DataGridView2.Rows(a).Cells(4).ErrorText
                            TagDiz(10, br) = DataGridView2.Rows(a).Cells(5).ErrorText
                            TagDiz(11, br) = DataGridView2.Rows(a).Cells(7).ErrorText


                            br = br + 1
                        End If
                    End If
                Next
            Next
        Next

        ' Rows that matched no child node under the first root were not buffered, so clearing the
        ' grid drops them.
        DataGridView2.Rows.Clear()

        For t = 0 To br - 1
            DataGridView2.Rows.Add()
            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(0).Value = TagDiz(0, t)
            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(1).Value = TagDiz(1, t)
            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(2).Value = TagDiz(2, t)
            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(3).Value = TagDiz(3, t)
            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(4).Value = TagDiz(4, t)
            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(5).Value = TagDiz(5, t)
            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(6).Value = TagDiz(6, t)
            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(7).Value = TagDiz(7, t)
            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(3).ErrorText = TagDiz(8, t)
            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(4).ErrorText = TagDiz(9, t)
            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(5).ErrorText = TagDiz(10, t)
            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(7).ErrorText = TagDiz(11, t)
        Next

    End Sub


    Private Sub DataGridView1_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.CurrentCellChanged


        ' CurrentCellAddress is (-1, -1) when there is no current cell, so both values can be -1.
        col = DataGridView1.CurrentCellAddress.X
        row = DataGridView1.CurrentCellAddress.Y

    End Sub


    Private Sub DataGridView1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseClick

        ' Only a right click opens the context menu.
        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub

        If Connect.Enabled = True Then

            ' While Connect is enabled and SelectNode is 2, Insert, Cut, Copy and Delete start
            ' disabled and come back only when the grid has more than one row and a row, or the
            ' first cell of one, is selected.
            If SelectNode = 2 Then

                Insert.Enabled = False
                CutToolStripMenuItem.Enabled = False
                CopyToolStripMenuItem.Enabled = False
                DeleteToolStripMenuItem.Enabled = False

                If DataGridView1.RowCount > 1 Then
                    Dim dr As Integer
                    ' This local row hides the row value kept by DataGridView1_CurrentCellChanged,
                    ' so counting selections leaves that value untouched.
                    Dim row As Integer
                    For row = 0 To DataGridView1.RowCount - 1
                        If DataGridView1.Rows(row).Selected = True Or DataGridView1.Rows(row).Cells(0).Selected = True Then
                            dr = dr + 1
                        End If
                    Next
                    If dr > 0 Then
                        Insert.Enabled = True
                        CutToolStripMenuItem.Enabled = True
                        CopyToolStripMenuItem.Enabled = True
                        DeleteToolStripMenuItem.Enabled = True
                    End If

                End If
                ' DataGridMenuEnb decides whether the menu opens; it appears at the pointer's
                ' screen position.
                If DataGridMenuEnb = True Then
                    DataGridMenu.Show(Control.MousePosition)
                End If
            End If
        End If

    End Sub

    Private Sub DataGridView1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DataGridView1.KeyPress

        If DataGridMenuEnb = False Then Exit Sub

        If Connect.Enabled = True Then

            If SelectNode = 2 Then
                ' Unlike the mouse handler this one never disables the items; it only enables them
                ' when rows are selected before forwarding a shortcut.
                If DataGridView1.RowCount > 1 Then
                    Dim dr As Integer
                    Dim row As Integer
                    For row = 0 To DataGridView1.RowCount - 1
                        If DataGridView1.Rows(row).Selected = True Or DataGridView1.Rows(row).Cells(0).Selected = True Then
                            dr = dr + 1
                        End If
                    Next
                    If dr > 0 Then
                        Insert.Enabled = True
                        CutToolStripMenuItem.Enabled = True
                        CopyToolStripMenuItem.Enabled = True
                        DeleteToolStripMenuItem.Enabled = True
                    End If
                End If


                ' Asc 3, 24 and 22 are the control characters of Ctrl+C, Ctrl+X and Ctrl+V, so the
                ' shortcuts run the same handlers as the menu.
                If Asc(e.KeyChar) = 3 Then
                    CopyToolStripMenuItem.PerformClick()
                End If

                If Asc(e.KeyChar) = 24 Then
                    CutToolStripMenuItem.PerformClick()
                End If

                If Asc(e.KeyChar) = 22 Then
                    PasteToolStripMenuItem.PerformClick()
                End If

            End If
        End If

    End Sub

    Private Sub Insert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Insert.Click
        ' Errors are ignored, for example an index of -1 when there is no current cell, so
        ' HataKontrol still runs.
        On Error Resume Next

        ' The blank row goes above the current cell's row, pushing it down.
        DataGridView1.Rows.Insert(DataGridView1.CurrentCellAddress.Y)
        HataKontrol()

    End Sub

    Private Sub CutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CutToolStripMenuItem.Click

        ' Copy must run before Delete so the rows reach the clipboard before they leave the grid.
        CopyToolStripMenuItem.PerformClick()

        DeleteToolStripMenuItem.PerformClick()

    End Sub

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click

        Dim str As String
        Dim t As Integer

        str = "CopyRow_WinTr¶"

        ' Stops at RowCount - 2, so the last row, the blank new-row line when one is shown, is
        ' never copied.
        For t = 0 To DataGridView1.RowCount - 2
            If DataGridView1.Rows(t).Selected = True Or DataGridView1.Rows(t).Cells(0).Selected = True Then
                ' Each row is five cells joined by STX and ended by "¶", after the
                ' "CopyRow_WinTr¶" header.
                str = str & DataGridView1.Rows(t).Cells(0).Value & STX & DataGridView1.Rows(t).Cells(1).Value & STX & DataGridView1.Rows(t).Cells(2).Value & STX & DataGridView1.Rows(t).Cells(3).Value & STX & DataGridView1.Rows(t).Cells(4).Value & "¶"
            End If
        Next

        ' Stored under the custom clipboard format Mpi_Row, which Paste reads back.
        Clipboard.SetData("Mpi_Row", str)

    End Sub

    Private Sub PasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem.Click

        ' Any error jumps to WriteBack, so rows pasted before the error are still checked and
        ' written to DataGridView2.
        On Error GoTo WriteBack

        Dim data As String
        Dim Row As Integer

        Dim t(), ColName() As String

        data = Clipboard.GetData("Mpi_Row")
        Row = DataGridView1.CurrentCellAddress.Y
        ' Because every row ends with "¶", the split has an empty last element: a header and two
        ' rows give four parts, and the loop reads parts 1 and 2.
        t = Split(data, "¶")

        ' With missing or foreign clipboard data the sub leaves before WriteBack, so nothing is
        ' written back.
        If t(0) <> "CopyRow_WinTr" Then Exit Sub

        Dim i As Integer
        For i = 1 To t.Length - 2

            ' Each row is inserted at Row and Row then moves down one, so pasted rows keep their
            ' copied order above the row that was current.
            DataGridView1.Rows.Insert(Row)

            ColName = Split(t(i), STX)
            DataGridView1.Rows(Row).Cells(0).Value = ColName(0)
            ' The tag name is made unique against both grids before it is stored.
            DataGridView1.Rows(Row).Cells(1).Value = CopyTagNameKontrol(ColName(1))
            DataGridView1.Rows(Row).Cells(2).Value = ColName(2)
            DataGridView1.Rows(Row).Cells(3).Value = ColName(3)
            DataGridView1.Rows(Row).Cells(4).Value = ColName(4)
            Row = Row + 1

        Next

' Reached after a full paste and after an error; it needs a selected tree node whose text is the
' group name.
WriteBack:
        HataKontrol()
        GroupGotur(TreeView1.SelectedNode.Text)

    End Sub

    ''' <summary>
    ''' Returns Orj_name unless it already appears in column 1 of DataGridView1, column 4 of
    ''' DataGridView2 or NotAvaTagName; then it tries Orj_name followed by 1, 2, 3 and so on.
    ''' Example: with Motor and Motor1 taken, the result is Motor2.
    ''' </summary>
    Function CopyTagNameKontrol(ByVal Orj_name As String)
        Dim TagName As String
        Dim t As Integer
        Dim list As New ArrayList
        Dim list2 As New ArrayList

        For t = 0 To DataGridView1.RowCount - 1
            list.Add(DataGridView1.Rows(t).Cells(1).Value)
        Next

        For t = 0 To DataGridView2.RowCount - 1
            list2.Add(DataGridView2.Rows(t).Cells(4).Value)
        Next

        TagName = Orj_name
        Dim j As Integer
        ' The number is always appended to the original name, not to an earlier attempt, so Motor1
        ' is followed by Motor2, not Motor11.
        Do While list.IndexOf(TagName) <> -1 OrElse list2.IndexOf(TagName) <> -1 OrElse Array.IndexOf(NotAvaTagName, TagName) <> -1
            j = j + 1
            TagName = Orj_name & CStr(j)
        Loop

        Return TagName

    End Function

    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click

        ' Room for the index of every row; only the first j entries are used.
        Dim Removed(DataGridView1.RowCount) As Integer
        Dim t As Integer
        Dim j As Integer

        ' The last row is skipped as in Copy, and indices are collected in ascending order.
        For t = 0 To DataGridView1.RowCount - 2
            If DataGridView1.Rows(t).Selected = True Or DataGridView1.Rows(t).Cells(0).Selected = True Then
                Removed(j) = t
                j = j + 1
            End If
        Next

        ' Removed(j - t) walks the indices from highest to lowest, so removing one row never
        ' shifts a row still waiting to be removed.
        For t = 1 To j
            DataGridView1.Rows().Remove(DataGridView1.Rows(Removed(j - t)))
        Next

        ' After checking, the edited group replaces its old rows in DataGridView2.
        HataKontrol()
        GroupGotur(TreeView1.SelectedNode.Text)

    End Sub

    Private Sub DataGridView1_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit

        HataKontrol()

    End Sub

    ''' <summary>
    ''' Upper-cases the letters i, ı, q, m, w, b, d and x, puts a space after the area letters, and
    ''' for DB addresses after the first three characters of the second part. Example: "db1.dbx0.1"
    ''' becomes "DB1.DBX 0.1" and "mw10" becomes "MW 10".
    ''' </summary>
    Function AdressDuzelt(ByVal str As String)

        Dim i As Integer
        Dim adress() As String
        ' Mid$ as a statement replaces the character in place, so str keeps its length through the
        ' loop; other letters are left as they are.
        For i = 1 To str.Length
            If Mid(str, i, 1) = "i" Or Mid(str, i, 1) = "ı" Then
                Mid$(str, i, 1) = "I"
            End If
            If Mid(str, i, 1) = "q" Then
                Mid$(str, i, 1) = "Q"
            End If
            If Mid(str, i, 1) = "m" Then
                Mid$(str, i, 1) = "M"
            End If
            If Mid(str, i, 1) = "w" Then
                Mid$(str, i, 1) = "W"
            End If
            If Mid(str, i, 1) = "b" Then
                Mid$(str, i, 1) = "B"
            End If
            If Mid(str, i, 1) = "d" Then
                Mid$(str, i, 1) = "D"
            End If
            If Mid(str, i, 1) = "x" Then
                Mid$(str, i, 1) = "X"
            End If
        Next

        If Mid(str, 1, 1) = "I" Or Mid(str, 1, 1) = "Q" Or Mid(str, 1, 1) = "M" Then
            ' A second character of B, W or D belongs to the area, so the space goes after two
            ' characters instead of one; an existing space is kept. Example: "I0.0" becomes "I
            ' 0.0".
            If Mid(str, 2, 1) <> "B" And Mid(str, 2, 1) <> "W" And Mid(str, 2, 1) <> "D" Then
                If Mid(str, 2, 1) <> " " Then
                    str = Mid(str, 1, 1) & " " & Mid(str, 2, str.Length - 1)
                End If
            Else
                If Mid(str, 3, 1) <> " " Then
                    str = Mid(str, 1, 2) & " " & Mid(str, 3, str.Length - 2)
                End If
            End If
        End If

        ' A DB address must contain a ".", or adress(1) is out of range; only the first three
        ' parts are rebuilt and any further part is dropped.
        If Mid(str, 1, 2) = "DB" Then
            adress = Split(str, ".")
            If Mid(adress(1), 4, 1) <> " " Then
                adress(1) = Mid(adress(1), 1, 3) & " " & Mid(adress(1), 4, adress(1).Length - 3)
            End If
            If adress.Length < 3 Then
                str = adress(0) & "." & adress(1)
            Else
                str = adress(0) & "." & adress(1) & "." & adress(2)
            End If
        End If


        Return str

    End Function

End Class
