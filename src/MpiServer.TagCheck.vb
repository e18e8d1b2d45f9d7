' Validates the tag rows of the configuration grid and handles the project's New, Open and Save
' buttons. HataKontrol works in two ways. When Connect is enabled, it rechecks every row of
' DataGridView1: address, tag name, value type, value and init data. Where a row's name and type
' are both blank, it fills them in, taking the name from TagNameBul. Otherwise it checks only the
' init-data cell at the shared row and col positions and, when that value is valid, queues a write
' for the matching DataGridView2 row through the YazVar and YazRowNo slots. Problems are reported
' by setting cell ErrorText, and the file buttons share FileName_, so an empty name makes Save go
' through Save As.
Imports System.Xml.XPath
Imports System.Data.OleDb


Partial Public Class MpiServer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised with a message text when a save is tried on a project whose tree has no nodes.
    ''' </summary>
    Public Event GenericErr As GenericErr_EventHandler

    ''' <summary>
    ''' Builds the next automatic name from names of the form Tag_&lt;number&gt; in DataGridView1
    ''' column 1, DataGridView2 column 4 and NotAvaTagName. It takes the largest suffix and returns
    ''' Tag_ followed by that maximum plus one. Names without the prefix, with nothing after it or
    ''' with a non-numeric suffix are skipped, so with no such names the result is Tag_1.
    ''' </summary>
    Public Function TagNameBul()
        ' Each counter keeps the highest suffix from one source and starts at 0.
        Dim Tag_No_Grid1, Tag_No_Grid2, Tag_No_NotAva As Integer
        Dim T_Temp As String
        For i As Integer = 0 To DataGridView1.RowCount - 1

            If DataGridView1.Rows(i).Cells(1).Value <> "" Then
                If DataGridView1.Rows(i).Cells(1).Value.ToString.StartsWith("Tag_") Then
                    If DataGridView1.Rows(i).Cells(1).Value.ToString.Length > 4 Then
                        ' Mid is 1-based, so position 5 is the first character after Tag_; for
                        ' Tag_12 the suffix is 12.
                        T_Temp = (Mid(DataGridView1.Rows(i).Cells(1).Value, 5, DataGridView1.Rows(i).Cells(1).Value.ToString.Length - 4))
                        If IsNumeric(T_Temp) Then
                            If T_Temp > Tag_No_Grid1 Then Tag_No_Grid1 = T_Temp
                        End If
                    End If
                End If
            End If
        Next

        For i As Integer = 0 To DataGridView2.RowCount - 1
            If DataGridView2.Rows(i).Cells(4).Value <> "" Then
                If DataGridView2.Rows(i).Cells(4).Value.ToString.StartsWith("Tag_") Then
                    If DataGridView2.Rows(i).Cells(4).Value.ToString.Length > 4 Then
                        T_Temp = (Mid(DataGridView2.Rows(i).Cells(4).Value, 5, DataGridView2.Rows(i).Cells(4).Value.ToString.Length - 4))
                        If IsNumeric(T_Temp) Then
                            If T_Temp > Tag_No_Grid2 Then Tag_No_Grid2 = T_Temp
                        End If
                    End If
                End If
            End If
        Next

        For i As Integer = 0 To NotAvaTagName.Count - 1
            If NotAvaTagName(i) <> "" Then
                If NotAvaTagName(i).StartsWith("Tag_") Then
                    If NotAvaTagName(i).Length > 4 Then
                        T_Temp = Mid(NotAvaTagName(i), 5, NotAvaTagName(i).Length - 4)
                        If IsNumeric(T_Temp) Then
                            If T_Temp > Tag_No_NotAva Then Tag_No_NotAva = T_Temp
                        End If
                    End If
                End If
            End If
        Next


        ' Picks the largest of the three maxima, and ties favour the first grid. Example: 3, 7 and
        ' 5 fail the first test, pass the second and give Tag_8. The + is evaluated before the &,
        ' so the number is incremented, not the text.
        If Tag_No_Grid1 >= Tag_No_Grid2 Then
            If Tag_No_Grid1 >= Tag_No_NotAva Then
                Return "Tag_" & Tag_No_Grid1 + 1
            End If
        End If
        If Tag_No_Grid2 >= Tag_No_Grid1 Then
            If Tag_No_Grid2 >= Tag_No_NotAva Then
                Return "Tag_" & Tag_No_Grid2 + 1
            End If
        End If
        Return "Tag_" & Tag_No_NotAva + 1
    End Function

    ''' <summary>
    ''' Under the Cik handler, a runtime error here, for example when TreeView1 has no selected
    ''' node, ends the method without any message.
    ''' </summary>
    Private Sub HataKontrol()

        On Error GoTo Cik
        Dim i, j, k As Integer
        Dim BoolExst As Boolean

        TagCount.Text = DataGridView2.RowCount
        Dim YeniNname, S_node() As String
        Dim BulunanDizi As ArrayList
        Dim AdresDizi() As String
        ' The text of the selected node before the first apostrophe names the current group; the
        ' duplicate check below compares it with DataGridView2 column 1.
        S_node = Split(TreeView1.SelectedNode.Text, "'")
        YeniNname = S_node(0)


        If Connect.Enabled = True Then

            Dim RowCountData1 As Integer = 1
            ' When the grid shows its empty new-row line, the loops stop one row earlier so that
            ' placeholder row is not validated.
            If DataGridView1.AllowUserToAddRows = True Then RowCountData1 = 2

            ' Snapshots of the names are taken before the loop, so names generated during this
            ' pass are not in them.
            Dim TagNames_DataGrid As New ArrayList
            For i = 0 To DataGridView1.RowCount - RowCountData1
                TagNames_DataGrid.Add(DataGridView1.Rows(i).Cells(1).Value)
            Next

            BulunanDizi = New ArrayList
            For i = 0 To DataGridView2.RowCount - 1
                BulunanDizi.Add(DataGridView2.Rows(i).Cells(4).Value)
            Next

            Dim ReturnType_ As String

            For i = 0 To DataGridView1.RowCount - RowCountData1

                Dim TypeTemp_bul As String = ""

                DataGridView1.Rows(i).Cells(0).ErrorText = String.Empty
                DataGridView1.Rows(i).Cells(1).ErrorText = String.Empty
                DataGridView1.Rows(i).Cells(2).ErrorText = String.Empty
                DataGridView1.Rows(i).Cells(4).ErrorText = String.Empty

                'Adres Kontrol
                On Error GoTo Adresref
                ' From here on, a runtime error while reading the address, such as a missing part
                ' after a dot, jumps to Adresref and marks the address wrong. A blank value or one
                ' with a leading space is rejected at once; otherwise the result of AdressDuzelt
                ' is written back to the cell before it is checked.
                ReturnType_ = DataGridView1.Rows(i).Cells(0).Value
                If ReturnType_ = "" Or Mid(ReturnType_, 1, 1) = " " Then GoTo Adresref
                ReturnType_ = AdressDuzelt(ReturnType_)
                DataGridView1.Rows(i).Cells(0).Value = ReturnType_
                ' Memory, input and output areas use two letters, one more character, then the
                ' byte number from position 4. Each upper limit leaves room for the whole item: a
                ' byte may start at 1023, a word at 1022 and a double word at 1020. TypeTemp_bul
                ' is set before the range tests, so it keeps its size even when the address is
                ' rejected.
                If Mid(ReturnType_, 1, 2) = "MB" Or Mid(ReturnType_, 1, 2) = "IB" Or Mid(ReturnType_, 1, 2) = "QB" Then
                    TypeTemp_bul = "Byte"
                    If integer_kontrol("Usigned int16", Mid(ReturnType_, 4, ReturnType_.Length - 3)) = False Then GoTo Adresref
                    If Val((Mid(ReturnType_, 4, ReturnType_.Length - 3))) > 1023 Then GoTo Adresref
                    GoTo AdresOk
                ElseIf Mid(ReturnType_, 1, 2) = "MW" Or Mid(ReturnType_, 1, 2) = "IW" Or Mid(ReturnType_, 1, 2) = "QW" Then
                    TypeTemp_bul = "Word"
                    If integer_kontrol("Usigned int16", Mid(ReturnType_, 4, ReturnType_.Length - 3)) = False Then GoTo Adresref
                    If Val((Mid(ReturnType_, 4, ReturnType_.Length - 3))) > 1022 Then GoTo Adresref
                    GoTo AdresOk
                ElseIf Mid(ReturnType_, 1, 2) = "MD" Or Mid(ReturnType_, 1, 2) = "ID" Or Mid(ReturnType_, 1, 2) = "QD" Then
                    TypeTemp_bul = "Dword"
                    If integer_kontrol("Usigned int16", Mid(ReturnType_, 4, ReturnType_.Length - 3)) = False Then GoTo Adresref
                    If Val((Mid(ReturnType_, 4, ReturnType_.Length - 3))) > 1020 Then GoTo Adresref
                    GoTo AdresOk
                ElseIf Mid(ReturnType_, 1, 2) = "M " Or Mid(ReturnType_, 1, 2) = "I " Or Mid(ReturnType_, 1, 2) = "Q " Then
                    TypeTemp_bul = "Bool"
                    AdresDizi = Split(ReturnType_, ".")
                    If integer_kontrol("Usigned int16", Mid(AdresDizi(0), 3, ReturnType_.Length - 2)) = False Then GoTo Adresref
                    If Val(Mid(AdresDizi(0), 3, ReturnType_.Length - 2)) > 1023 Then GoTo Adresref
                    If integer_kontrol("Usigned int16", AdresDizi(1)) = False Then GoTo Adresref
                    If Val(AdresDizi(1)) > 7 Then GoTo Adresref
                    GoTo AdresOk
                End If

                ' Data block form: the block number in the first dot-separated part must not
                ' exceed 1023, and an address without a dot is rejected.
                AdresDizi = Split(ReturnType_, ".")
                If Mid(AdresDizi(0), 1, 2) = "DB" Then
                    If integer_kontrol("Usigned int16", Mid(AdresDizi(0), 3, ReturnType_.Length - 2)) = False Then GoTo Adresref
                    If Val(Mid(AdresDizi(0), 3, ReturnType_.Length - 2)) > 1023 Then GoTo Adresref
                End If

                If AdresDizi.Length < 2 Then GoTo Adresref

                ' The offset starts at position 5 of the second part, after three letters and one
                ' more character. The limits keep the item inside 0 to 8191, so a word may start
                ' at 8190 and a double word at 8188. For DBX the bit comes from a third
                ' dot-separated part and must be 0 to 7.
                If Mid(AdresDizi(1), 1, 3) = "DBB" Then
                    TypeTemp_bul = "Byte"
                    If integer_kontrol("Usigned int16", Mid(AdresDizi(1), 5, ReturnType_.Length - 4)) = False Then GoTo Adresref
                    If Val((Mid(AdresDizi(1), 5, ReturnType_.Length - 4))) > 8191 Then GoTo Adresref
                    GoTo AdresOk
                ElseIf Mid(AdresDizi(1), 1, 3) = "DBW" Then
                    TypeTemp_bul = "Word"
                    If integer_kontrol("Usigned int16", Mid(AdresDizi(1), 5, ReturnType_.Length - 4)) = False Then GoTo Adresref
                    If Val((Mid(AdresDizi(1), 5, ReturnType_.Length - 4))) > 8190 Then GoTo Adresref
                    GoTo AdresOk
                ElseIf Mid(AdresDizi(1), 1, 3) = "DBD" Then
                    TypeTemp_bul = "Dword"
                    If integer_kontrol("Usigned int16", Mid(AdresDizi(1), 5, ReturnType_.Length - 4)) = False Then GoTo Adresref
                    If Val((Mid(AdresDizi(1), 5, ReturnType_.Length - 4))) > 8188 Then GoTo Adresref
                    GoTo AdresOk
                ElseIf Mid(AdresDizi(1), 1, 3) = "DBX" Then
                    TypeTemp_bul = "Bool"
                    If integer_kontrol("Usigned int16", Mid(AdresDizi(1), 5, ReturnType_.Length - 4)) = False Then GoTo Adresref
                    If Val((Mid(AdresDizi(1), 5, ReturnType_.Length - 4))) > 8191 Then GoTo Adresref
                    If integer_kontrol("Usigned int16", AdresDizi(2)) = False Then GoTo Adresref
                    If Val(AdresDizi(2)) > 7 Then GoTo Adresref
                    GoTo AdresOk
                End If

' An address that matched none of the forms above also reaches this point.
Adresref:
                DataGridView1.Rows(i).Cells(0).ErrorText = "Wrong Adress!"
AdresOk:
                ' Auto-fill happens only when both name and type are empty: a generated Tag_ name
                ' plus the unsigned type of the address size. TagNameBul reads the grid each time,
                ' so names generated for earlier rows in this pass are counted.
                If DataGridView1.Rows(i).Cells(1).Value = "" And DataGridView1.Rows(i).Cells(2).Value = "" Then
                    If TypeTemp_bul = "Bool" Then
                        DataGridView1.Rows(i).Cells(1).Value = TagNameBul()
                        DataGridView1.Rows(i).Cells(2).Value = "Boolean"
                    End If

                    If TypeTemp_bul = "Byte" Then
                        DataGridView1.Rows(i).Cells(1).Value = TagNameBul()
                        DataGridView1.Rows(i).Cells(2).Value = "Usigned int8"
                    End If

                    If TypeTemp_bul = "Word" Then
                        DataGridView1.Rows(i).Cells(1).Value = TagNameBul()
                        DataGridView1.Rows(i).Cells(2).Value = "Usigned int16"
                    End If

                    If TypeTemp_bul = "Dword" Then
                        DataGridView1.Rows(i).Cells(1).Value = TagNameBul()
                        DataGridView1.Rows(i).Cells(2).Value = "Usigned int32"
                    End If

                End If

                ' A blank name or one starting with a space is an error, and karekter then checks
                ' the characters.
                If DataGridView1.Rows(i).Cells(1).Value = "" Or Mid(DataGridView1.Rows(i).Cells(1).Value, 1, 1) = " " Then
                    DataGridView1.Rows(i).Cells(1).ErrorText = "Tag Name Empty!"
                End If


                If karekter(DataGridView1.Rows(i).Cells(1).Value) = False Then DataGridView1.Rows(i).Cells(1).ErrorText = "Illegal character!"

                'Ayni Tag Name Kontrolü
                k = TagNames_DataGrid.IndexOf(DataGridView1.Rows(i).Cells(1).Value)
                ' IndexOf returns the first row with this name, so the first of a set of
                ' duplicates passes and each later one is flagged. For example, if rows 0 and 3
                ' are both named Tag_2, row 3 gets the error.
                If k > -1 Then
                    If i <> k Then DataGridView1.Rows(i).Cells(1).ErrorText = "Same Tag name detection!"
                End If

                'eger bulundugumuz satirdaki tag name group icerisinde varsa alltaki kod diger read write kisminda cakisiyor
                If SelectNode = 2 Then
                    ' With SelectNode equal to 2, a name already used in DataGridView2 clashes
                    ' unless that row's group in column 1 is the selected group.
                    k = BulunanDizi.IndexOf(DataGridView1.Rows(i).Cells(1).Value)
                    If k > -1 Then
                        If YeniNname <> DataGridView2.Rows(k).Cells(1).Value Then DataGridView1.Rows(i).Cells(1).ErrorText = "Same Tag name detection!"
                    End If
                End If


                '<Start> Not Available icerisinde aynı isimli tag varsa hata
                k = Array.IndexOf(Me.NotAvaTagName, DataGridView1.Rows(i).Cells(1).Value)
                ' A name listed in NotAvaTagName is also a clash.
                If k > -1 Then DataGridView1.Rows(i).Cells(1).ErrorText = "Same Tag name detection!"
                '<End>

                'Value Type Kontrol
                ReturnType_ = CStr(DataGridView1.Rows(i).Cells(2).Value)

                ' Each address size accepts only these type names; any other type is flagged and
                ' the value check is skipped.
                If TypeTemp_bul = "Bool" AndAlso ReturnType_ = "Boolean" Then GoTo ValueOk
                If TypeTemp_bul = "Byte" AndAlso (ReturnType_ = "Usigned int8" Or ReturnType_ = "Signed int8") Then GoTo ValueOk
                If TypeTemp_bul = "Word" AndAlso (ReturnType_ = "Usigned int16" Or ReturnType_ = "Signed int16" Or ReturnType_ = "Date" Or ReturnType_ = "Simatic Time" Or ReturnType_ = "Counter") Then GoTo ValueOk
                If TypeTemp_bul = "Dword" AndAlso (ReturnType_ = "Usigned int32" Or ReturnType_ = "Signed int32" Or ReturnType_ = "Floatpoint" Or ReturnType_ = "Time" Or ReturnType_ = "Time Of Day") Then GoTo ValueOk

                DataGridView1.Rows(i).Cells(2).ErrorText = "Wrong value type!"

                GoTo ValueYanlis
ValueOk:

                ' integer_kontrol checks column 3 against the type, and on success the code writes
                ' back Ret_Sayi. On failure the cell is reset to a zero value in the type's
                ' format, built with the Ayrac and AyracTime separators, or to today's date for
                ' Date.
                If integer_kontrol(ReturnType_, DataGridView1.Rows(i).Cells(3).Value) = False Then
                    If ReturnType_ = "Boolean" Then
                        DataGridView1.Rows(i).Cells(3).Value = False
                    ElseIf ReturnType_ = "Floatpoint" Then
                        DataGridView1.Rows(i).Cells(3).Value = "0" & Ayrac & "0"
                    ElseIf ReturnType_ = "Simatic Time" Then
                        DataGridView1.Rows(i).Cells(3).Value = "0" & AyracTime & "0" & AyracTime & "0.0"
                    ElseIf ReturnType_ = "Time Of Day" Then
                        DataGridView1.Rows(i).Cells(3).Value = "0" & AyracTime & "0" & AyracTime & "0.0"
                    ElseIf ReturnType_ = "Time" Then
                        DataGridView1.Rows(i).Cells(3).Value = "0" & AyracTime & "0" & AyracTime & "0" & AyracTime & "0.0"
                    ElseIf ReturnType_ = "Date" Then
                        DataGridView1.Rows(i).Cells(3).Value = Now().ToShortDateString
                    Else
                        DataGridView1.Rows(i).Cells(3).Value = 0
                    End If
                Else
                    DataGridView1.Rows(i).Cells(3).Value = Ret_Sayi
                End If
' Init data in column 4 is optional: blank or leading-space text is cleared. Otherwise it must
' pass integer_kontrol for the type in column 2 and is then replaced by Ret_Sayi.
ValueYanlis:

                'Init Data Kontrol
                If DataGridView1.Rows(i).Cells(4).Value <> "" And Mid(DataGridView1.Rows(i).Cells(4).Value, 1, 1) <> " " Then

                    If integer_kontrol(CStr(DataGridView1.Rows(i).Cells(2).Value), CStr(DataGridView1.Rows(i).Cells(4).Value)) = True Then
                        DataGridView1.Rows(i).Cells(4).Value = Ret_Sayi
                        j = 1
                    Else
                        DataGridView1.Rows(i).Cells(4).ErrorText = "Wrong Value!"
                    End If
                Else
                    DataGridView1.Rows(i).Cells(4).Value = ""
                End If
            Next
            ' The full check ends here; the single-cell path below runs only when Connect is
            ' disabled.
            Exit Sub
        End If

        ' Handles one edited init-data cell, given by the row and col fields. BoolExst becomes
        ' True only when a non-blank value passes the check, and only then is a write queued.
        If col = 4 Then

            DataGridView1.Rows(row).Cells(4).ErrorText = String.Empty

            If DataGridView1.Rows(row).Cells(4).Value = "" Or Mid(DataGridView1.Rows(row).Cells(4).Value, 1, 1) = " " Then
                DataGridView1.Rows(row).Cells(4).Value = ""
            Else

                If integer_kontrol(CStr(DataGridView1.Rows(row).Cells(2).Value), CStr(DataGridView1.Rows(row).Cells(4).Value)) = True Then
                    DataGridView1.Rows(row).Cells(4).Value = Ret_Sayi
                    BoolExst = True
                Else
                    DataGridView1.Rows(row).Cells(4).ErrorText = "Wrong Value!"
                End If
            End If

            ' Finds the DataGridView2 row with the same tag name in column 4; the first match
            ' receives the value and error text in column 7, and the search stops.
            For i = 0 To DataGridView2.RowCount - 1
                If DataGridView2.Rows(i).Cells(4).Value = DataGridView1.Rows(row).Cells(1).Value Then
                    If BoolExst = True Then
                        ' Looks for the first free slot from YazSıra up to the next-to-last
                        ' element of YazVar. The row is stored only if it is not already in
                        ' YazRowNo, so a row waiting to be written is not queued twice; the search
                        ' stops at the first free slot either way.
                        For j = YazSıra To YazVar.Length - 2
                            If YazVar(j) = False Then

                                PollSyc_ = PollTime 'Her yazmadan yeni yazma setlendikten sonra bekleme zamanı sıfırlanıyor
                                If Array.IndexOf(Of Integer)(YazRowNo, i) = -1 Then
                                    YazRowNo(j) = i
                                    YazVar(j) = True
                                End If
                                Exit For

                            End If
                        Next
                    End If
                    DataGridView2.Rows(i).Cells(7).Value = DataGridView1.Rows(row).Cells(4).Value
                    DataGridView2.Rows(i).Cells(7).ErrorText = DataGridView1.Rows(row).Cells(4).ErrorText
                    Exit For
                End If
            Next
        End If

' Exit point for the Cik handler.
Cik:
    End Sub

    ''' <summary>
    ''' Refuses an empty project, asks for a path, keeps it in FileName_ and saves through Kaydet.
    ''' Cancelling the dialog leaves FileName_ unchanged.
    ''' </summary>
    Private Sub SaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAs.Click

        If TreeView1.Nodes.Count = 0 Then
            RaiseEvent GenericErr(Me, "Project is empty!")
            Exit Sub
        End If
        If SaveFileDialog1.ShowDialog <> DialogResult.OK Then Exit Sub
        FileName_ = SaveFileDialog1.FileName
        Kaydet()

    End Sub

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        If TreeView1.Nodes.Count = 0 Then
            RaiseEvent GenericErr(Me, "Project is empty!")
            Exit Sub
        End If
        ' Without a stored path, Save goes through Save As, which asks for one.
        If FileName_ = "" Then
            SaveAs.PerformClick()
        Else
            Kaydet()
        End If

    End Sub

    Private Sub NewButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewButton.Click
        NewButtonYrd()
    End Sub


    ''' <summary>
    ''' Resets the project: clears both grids and the tree, stops row adding and deleting in
    ''' DataGridView1, and clears FileName_ so the next save asks for a path.
    ''' </summary>
    Private Sub NewButtonYrd()
        DataGridView1.Rows.Clear()
        DataGridView1.AllowUserToAddRows = False
        DataGridView1.AllowUserToDeleteRows = False
        DataGridView2.Rows.Clear()
        TreeView1.Nodes.Clear()
        FileName_ = ""
    End Sub

    ''' <summary>
    ''' After the dialog is accepted, the current grids and tree are cleared before KayitGetir loads
    ''' the chosen file. Its path becomes FileName_ for later saves.
    ''' </summary>
    Private Sub OpenButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenButton.Click

        If OpenFileDialog1.ShowDialog <> DialogResult.OK Then Exit Sub
        DataGridView1.Rows.Clear()
        DataGridView2.Rows.Clear()
        TreeView1.Nodes.Clear()
        FileName_ = ""
        FileName_ = OpenFileDialog1.FileName
        KayitGetir()

    End Sub

End Class
