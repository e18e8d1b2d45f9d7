' Saves and restores the control's project. Kaydet writes toolbar and menu visibility flags, the
' TreeView nodes and each DataGridView2 tag row to FileName_ as ¶-separated lines. KayitGetir
' reads the file back through GetStreamReader and rebuilds the UI. LoadSettings_ and SaveSettings_
' set FileName_ before calling these, Connect_ starts or stops the link, and the network
' properties rewrite the root node text. The default property Value_ reads tag values from column
' 6 and queues writes into the YazRowNo/YazVar slots through YazYerBul, while the child controls'
' mouse and key events are re-raised from the control itself.
Imports System.IO
Imports System.Text

Partial Public Class MpiServer
    Inherits System.Windows.Forms.UserControl

#Region "OZELLİKLER"

#Region "Proje Ozellikleri"
    ''' <summary>
    ''' Writes the project as text lines in a fixed order: one D line of six 0/1 flags, then A, B
    ''' and C lines for tree nodes at depths one, two and three in depth-first order, then one Tag
    ''' line per DataGridView2 row. KayitGetir depends on this exact order and field layout, and
    ''' nodes deeper than three levels are not written.
    ''' </summary>
    Private Sub Kaydet()
        Try
            ' When SelectNode is 2, GroupGotur runs with the selected node's text before anything
            ' is written, so its effect is part of the saved data.
            If SelectNode = 2 Then
                GroupGotur(TreeView1.SelectedNode.Text)
            End If
            Dim dosya As IO.StreamWriter
            ' False means overwrite, so the file is recreated on every save.
            dosya = My.Computer.FileSystem.OpenTextFileWriter(FileName_, False)
            Dim yaz As String
            ' The flag order must match KayitGetir: NewButton, Connect, ToolStrip1, StatusStrip1,
            ' GroupMenuEnb, DataGridMenuEnb. For example, with everything shown the line is
            ' D¶1¶1¶1¶1¶1¶1¶.
            If NewButton.Visible = False Then
                yaz = "D" + "¶" + "0" + "¶"
            Else
                yaz = "D" + "¶" + "1" + "¶"
            End If
            If Connect.Visible = False Then
                yaz = yaz + "0" + "¶"
            Else
                yaz = yaz + "1" + "¶"
            End If
            If ToolStrip1.Visible = False Then
                yaz = yaz + "0" + "¶"
            Else
                yaz = yaz + "1" + "¶"
            End If
            If StatusStrip1.Visible = False Then
                yaz = yaz + "0" + "¶"
            Else
                yaz = yaz + "1" + "¶"
            End If
            If GroupMenuEnb = False Then
                yaz = yaz + "0" + "¶"
            Else
                yaz = yaz + "1" + "¶"
            End If
            If DataGridMenuEnb = False Then
                yaz = yaz + "0" + "¶"
            Else
                yaz = yaz + "1" + "¶"
            End If
            dosya.WriteLine(yaz)

            Dim SayacX, Sayacy, SayacZ, Sayacİ As Integer

            ' Depth-first order lets the loader attach each B to the last A and each C to the last
            ' B without storing parent indices.
            For SayacX = 0 To TreeView1.Nodes.Count - 1
                yaz = "A" + "¶" + TreeView1.Nodes.Item(SayacX).Text
                dosya.WriteLine(yaz)
                For Sayacy = 0 To TreeView1.Nodes(SayacX).Nodes.Count - 1
                    yaz = "B" + "¶" + TreeView1.Nodes.Item(SayacX).Nodes(Sayacy).Text
                    dosya.WriteLine(yaz)
                    For SayacZ = 0 To TreeView1.Nodes(SayacX).Nodes(Sayacy).Nodes.Count - 1
                        yaz = "C" + "¶" + TreeView1.Nodes.Item(SayacX).Nodes(Sayacy).Nodes(SayacZ).Text
                        dosya.WriteLine(yaz)
                    Next
                Next
            Next
            ' Each row becomes Tag followed by eight cell values, so splitting it on load yields
            ' fields 0 to 8. An empty cell still writes its separator and keeps the later
            ' positions.
            For Sayacİ = 0 To DataGridView2.RowCount - 1
                yaz = "Tag" & "¶" & _
                    DataGridView2.Rows(Sayacİ).Cells(0).Value & "¶" & _
                    DataGridView2.Rows(Sayacİ).Cells(1).Value & "¶" & _
                    DataGridView2.Rows(Sayacİ).Cells(2).Value & "¶" & _
                    DataGridView2.Rows(Sayacİ).Cells(3).Value & "¶"
                yaz = yaz & _
                    DataGridView2.Rows(Sayacİ).Cells(4).Value & "¶" & _
                    DataGridView2.Rows(Sayacİ).Cells(5).Value & "¶" & _
                    DataGridView2.Rows(Sayacİ).Cells(6).Value & "¶" & _
                    DataGridView2.Rows(Sayacİ).Cells(7).Value
                dosya.WriteLine(yaz)
            Next
            dosya.Close()
        Catch ex As Exception
            RaiseEvent GenericErr_(Me, "File Save Error:" + ex.Message)
        End Try
    End Sub
#End Region
#Region "file operations"
    Public Overloads Function GetStreamReader()
        On Error GoTo L0
        Dim Reader As StreamReader, Okunan As String
        Dim Dizi() As String
        Reader = My.Computer.FileSystem.OpenTextFileReader(FileName_)
        Okunan = Reader.ReadLine()
        ' If the first line splits into more than one field, the separator decoded correctly, so
        ' the file is reopened with the default reader. Otherwise, or on any error, it is reopened
        ' with Encoding.Default, the system ANSI code page.
        Dizi = Split(Okunan, "¶")
        ' The probing reader is closed so the caller gets a fresh reader positioned at the first
        ' line.
        Reader.Close()
        If Dizi.Length > 1 Then
            Return My.Computer.FileSystem.OpenTextFileReader(FileName_)
        End If
L0:
        Return My.Computer.FileSystem.OpenTextFileReader(FileName_, System.Text.Encoding.Default)
    End Function
    ''' <summary>
    ''' Rebuilds the control from FileName_. After Acılıs, each line is split on ¶ and dispatched by
    ''' its first field. Any read error is reported through GenericErr_, and the post-load step
    ''' still runs on whatever was loaded.
    ''' </summary>
    Private Sub KayitGetir()
        Dim Reader As StreamReader
        Try
            ' Top counts the A lines read so far and Salt counts the B lines under the current A,
            ' and each indexes the tree as count minus one. For example, A, B, B, C puts C under
            ' the second child of the first root.
            Dim Okunan As String, Dizi() As String, Top As Integer, Salt As Integer
            Dim loc As Point
            Acılıs()
            If My.Computer.FileSystem.FileExists(FileName_) Then
                Reader = GetStreamReader()
                Do While Reader.Peek >= 0
                    Okunan = Reader.ReadLine()
                    Dizi = Split(Okunan, "¶")

                    If Dizi(0) = "D" Then
                        ' The text field is compared with 0 numerically, so "0" hides and any
                        ' other number shows. This first flag drives all the file buttons and
                        ' their separator together.
                        If Dizi(1) = 0 Then
                            NewButton.Visible = False
                            OpenButton.Visible = False
                            SaveButton.Visible = False
                            SaveAs.Visible = False
                            ToolStripSeparator3.Visible = False
                        Else
                            NewButton.Visible = True
                            OpenButton.Visible = True
                            SaveButton.Visible = True
                            SaveAs.Visible = True
                            ToolStripSeparator3.Visible = True
                        End If
                        If Dizi(2) = 0 Then
                            Connect.Visible = False
                            DisConnect.Visible = False
                        Else
                            Connect.Visible = True
                            DisConnect.Visible = True
                        End If
                        If Dizi(3) = 0 Then
                            ToolStrip1.Visible = False
                        Else
                            ToolStrip1.Visible = True
                        End If
                        If Dizi(4) = 0 Then
                            StatusStrip1.Visible = False
                        Else
                            StatusStrip1.Visible = True
                        End If
                        ' The split container fills the space left by the bars: 25 pixels for
                        ' ToolStrip1 at the top and 22 for StatusStrip1. For example, with Height
                        ' 300 and both bars shown, it sits at Y 25 with height 253; loc stays at
                        ' 0,0 when the toolbar is hidden.
                        If ToolStrip1.Visible = False Then
                            SplitContainer1.Location = loc
                            If StatusStrip1.Visible = True Then
                                SplitContainer1.Height = Me.Height - 22
                            Else
                                SplitContainer1.Height = Me.Height
                            End If
                        Else
                            If StatusStrip1.Visible = True Then
                                SplitContainer1.Height = Me.Height - 25 - 22
                            Else
                                SplitContainer1.Height = Me.Height - 25
                            End If
                            loc.Y = 25
                            SplitContainer1.Location = loc
                        End If
                        If Dizi(5) = 0 Then
                            GroupMenuEnb = False
                        Else
                            GroupMenuEnb = True
                        End If
                        If Dizi(6) = 0 Then
                            DataGridMenuEnb = False
                        Else
                            DataGridMenuEnb = True
                        End If
                    End If

                    If Dizi(0) = "A" Then
                        TreeView1.Nodes.Add(Dizi(1))
                        Top += 1
                        ' Salt is reset so the next B under this root is indexed from zero.
                        Salt = 0
                    End If
                    If Dizi(0) = "B" Then
                        ' A B line before any A makes Top - 1 equal -1, and the resulting
                        ' exception ends the loop and is reported as a load error.
                        TreeView1.Nodes(Top - 1).Nodes.Add(Dizi(1))
                        Salt += 1
                    End If
                    If Dizi(0) = "C" Then
                        TreeView1.Nodes(Top - 1).Nodes(Salt - 1).Nodes.Add(Dizi(1))
                    End If
                    If Dizi(0) = "Tag" Then
                        ' Cells 0 to 7 take fields 1 to 8 in the order Kaydet wrote them.
                        If Dizi.Length > 6 Then
                            DataGridView2.Rows.Add()
                            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(0).Value = Dizi(1)
                            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(1).Value = Dizi(2)
                            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(2).Value = Dizi(3)
                            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(3).Value = Dizi(4)
                            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(4).Value = Dizi(5)
                            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(5).Value = Dizi(6)
                            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(6).Value = Dizi(7)
                            DataGridView2.Rows(DataGridView2.RowCount - 1).Cells(7).Value = Dizi(8)
                        End If
                    End If
                Loop
                Reader.Close()
            End If
        Catch ex As Exception
            If Reader IsNot Nothing Then Reader.Close()
            RaiseEvent GenericErr_(Me, "File Load Error:" + ex.Message)
        End Try
        Try
            ' Closes VB file number 1 and ignores any error, such as no file being open.
            FileClose(1)
        Catch ex As Exception

        End Try

        ' Resetting SelectNode means a save made straight after loading skips the GroupGotur step.
        SelectNode = 0
        If TreeView1.Nodes.Count > 0 Then

            TreeView1.SelectedNode = TreeView1.Nodes(0)
            NetPropertDoldur()
            NodeOld_ = TreeView1.SelectedNode.Text
            DataGridView1.Columns(0).ReadOnly = True
            DataGridView1.Columns(1).ReadOnly = True
            DataGridView1.Columns(2).ReadOnly = True
            DataGridView1.AllowUserToAddRows = False
            DataGridView1.AllowUserToDeleteRows = False
            NetworkGetir()
            HataKontrol()
            Dim SayacX As Integer
            ' Copies validation errors row by row from DataGridView1 into DataGridView2, mapping
            ' columns 0, 1, 2 and 4 to 3, 4, 5 and 7. DataGridView2 needs at least as many rows as
            ' DataGridView1 for these indexes.
            For SayacX = 0 To DataGridView1.RowCount - 1
                DataGridView2.Rows(SayacX).Cells(3).ErrorText = DataGridView1.Rows(SayacX).Cells(0).ErrorText
                DataGridView2.Rows(SayacX).Cells(4).ErrorText = DataGridView1.Rows(SayacX).Cells(1).ErrorText
                DataGridView2.Rows(SayacX).Cells(5).ErrorText = DataGridView1.Rows(SayacX).Cells(2).ErrorText
                DataGridView2.Rows(SayacX).Cells(7).ErrorText = DataGridView1.Rows(SayacX).Cells(4).ErrorText
            Next
            TreeView1.ExpandAll()
        End If
    End Sub

#End Region

#Region "Yapı Özellikleri"

    ''' <summary>
    ''' These handlers re-raise child-control mouse and key events with Me as sender, so the host
    ''' receives them as events of the UserControl itself.
    ''' </summary>
    Private Sub DataGridView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub
    Private Sub DataGridView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseUp
        RaiseEvent MouseUp(Me, e)
    End Sub
    Private Sub DataGridView1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub
    Private Sub DataGridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown
        RaiseEvent KeyDown(Me, e)
    End Sub
    Private Sub TreeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub
    Private Sub TreeView1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub
    Private Sub TreeView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView1.KeyDown
        RaiseEvent KeyDown(Me, e)
    End Sub
    Private Sub ToolStrip1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolStrip1.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub
    Private Sub ToolStrip1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolStrip1.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub
    Private Sub ToolStrip1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolStrip1.MouseUp
        RaiseEvent MouseUp(Me, e)
    End Sub
    Private Sub ToolStrip1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStrip1.KeyDown
        RaiseEvent KeyDown(Me, e)
    End Sub

#End Region
#End Region
#Region "Drivers Function"
    ' Hmi tag yazmak ve okumak icin default
    Default Public Property Value_(ByVal TagId As Integer) As String
        Get
            ' TagId is a DataGridView2 row index and column 6 holds the current value. An index at
            ' or past RowCount returns an empty string.
            If TagId < DataGridView2.RowCount Then
                Return DataGridView2.Rows(TagId).Cells(6).Value
            Else
                Return ""
            End If
        End Get
        Set(ByVal vValue As String)
            If TagId > DataGridView2.RowCount - 1 Then
                GoTo Hata
            End If
            ' While disconnected, or for an empty value, nothing is written and ReadValue_ echoes
            ' the current column 6 value back.
            If Connect_ = False Then
                RaiseEvent ReadValue_(Me, TagId, DataGridView2.Rows(TagId).Cells(6).Value)
            Else
                If vValue = "" Then
                    RaiseEvent ReadValue_(Me, TagId, DataGridView2.Rows(TagId).Cells(6).Value)
                    Exit Property
                End If
                ' integer_kontrol checks vValue against column 5. On success Ret_Sayi is stored in
                ' column 7; on failure the current value is echoed instead.
                If integer_kontrol(DataGridView2.Rows(TagId).Cells(5).Value, vValue) = False Then
                    RaiseEvent ReadValue_(Me, TagId, DataGridView2.Rows(TagId).Cells(6).Value)
                Else
                    DataGridView2.Rows(TagId).Cells(7).Value = Ret_Sayi
                    ' Unless SenkronBlok is set, a tag that Senkron maps to a DataGridView1 row
                    ' also gets the new value in that row's column 4, and ReadValueBlok is set for
                    ' it.
                    If SenkronBlok = False Then
                        If Senkron(TagId) > -1 Then
                            DataGridView1.Rows(Senkron(TagId)).Cells(4).Value = DataGridView2.Rows(TagId).Cells(7).Value
                            ReadValueBlok(TagId) = True
                        End If
                    End If
                    ' A tag not yet in YazRowNo gets a slot. If its first match is the slot at
                    ' YazSıra, a new slot is taken only when no later slot holds it. A match
                    ' anywhere else means it is already queued and nothing is added.
                    Dim SonBulunan As Integer = Array.IndexOf(YazRowNo, TagId)
                    If SonBulunan = -1 Then
                        YazYerBul(TagId)
                    ElseIf SonBulunan = YazSıra Then
                        If SonBulunan + 1 < YazRowNo.Length Then
                            SonBulunan = Array.IndexOf(YazRowNo, TagId, SonBulunan + 1)
                            If SonBulunan = -1 Then
                                YazYerBul(TagId)
                            End If
                        Else
                            YazYerBul(TagId)
                        End If
                    End If
                    ' Exiting here keeps a successful write from falling through to Hata.
                    Exit Property
                End If
            End If
Hata:
            RaiseEvent SetErr_(Me, TagId)
        End Set
    End Property
    ''' <summary>
    ''' Claims a free write slot: the first False in YazVar at or after YazSıra, otherwise the first
    ''' from index 0. For example, with four slots, YazSıra 2 and slots 2 and 3 taken, slot 0 is
    ''' used. The slot records TagId, PollSyc_ is set to PollTime, and when every slot is taken
    ''' nothing is queued.
    ''' </summary>
    Public Sub YazYerBul(ByVal TagId As Integer)
        Dim SelectItem As Integer = Array.IndexOf(YazVar, False, YazSıra)
        If SelectItem > -1 Then
            PollSyc_ = PollTime
            YazRowNo(SelectItem) = TagId
            YazVar(SelectItem) = True
        Else
            SelectItem = Array.IndexOf(YazVar, False)
            If SelectItem > -1 Then
                PollSyc_ = PollTime
                YazRowNo(SelectItem) = TagId
                YazVar(SelectItem) = True
            End If
        End If
    End Sub
#Region "Zaman Ayarları"

#End Region
    ''' <summary>
    ''' The setter derives a key from the owner name plus a fixed suffix. Each character code is
    ''' shifted left by 3, halved, squared, multiplied by its 1-based position and reduced by 1111,
    ''' then its text is cut to three characters or padded with zeros. The parts are joined by
    ''' dashes. For example, A at position 1 gives 520, 260, 67600 and 66489, so its part is 664. A
    ''' match sets TimeOutCnt to -1.
    ''' </summary>
    Public Property Licence_(ByVal LicenceOwner As String) As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
            If LicenceOwner = "" Then Exit Property
            LicenceOwner = LicenceOwner + "S7 Mpi"
            Dim licence As String = ""
            Dim tmp As String
            For i As Integer = 1 To LicenceOwner.Length
                Dim Karakter As Integer = Asc(Mid(LicenceOwner, i, 1))
                Karakter = Karakter << 3
                Karakter = Karakter / 2
                Karakter = Karakter * Karakter * i
                Karakter = Karakter - 1111
                tmp = Karakter
                If tmp.Length > 3 Then tmp = Mid(tmp, 1, 3)
                If tmp.Length < 3 Then tmp = tmp + "0"
                If tmp.Length < 2 Then tmp = tmp + "00"
                If tmp.Length < 1 Then tmp = tmp + "000"
                licence = licence + tmp + "-"
            Next
            licence = Mid(licence, 1, licence.Length - 1)
            If licence = value Then TimeOutCnt = -1
        End Set
    End Property
#End Region
#Region "Mpi Server Interface Kısmı"

    Public Property DerlemeZaman_(ByVal Zaman As DateTime) As DateTime
        Get
            Return ""
        End Get
        Set(ByVal value As DateTime)
            DerlemeZaman = value
        End Set
    End Property



    ''' <summary>
    ''' The getter returns the project path. The setter ignores an empty path and acts only while
    ''' Connect is enabled. NewButtonYrd runs before FileName_ changes, then the file is loaded or
    ''' GenericErr_ reports that it is missing.
    ''' </summary>
    Public Property LoadSettings_() As String
        Get
            Return FileName_
        End Get
        Set(ByVal value As String)
            If value = "" Then Exit Property
            If Connect.Enabled = True Then
                NewButtonYrd()
                FileName_ = value
                If My.Computer.FileSystem.FileExists(FileName_) Then
                    KayitGetir()
                Else
                    RaiseEvent GenericErr_(Me, "File not found!")
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' FileName_ is set before Kaydet so the save goes to the given path, and an empty path changes
    ''' nothing.
    ''' </summary>
    Public Sub SaveSettings_(ByVal value As String)
        If value = "" Then Exit Sub
        FileName_ = value
        Try
            Kaydet()
        Catch ex As Exception
            RaiseEvent GenericErr_(Me, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The state is read from DisConnect.Enabled. Setting True connects only while Connect is
    ''' enabled. Setting False acts only while Connect is disabled, setting ConnectOff_ and
    ''' resetting PollSyc_ to PollTime. Other combinations do nothing.
    ''' </summary>
    Public Property Connect_() As Boolean
        Get
            Return DisConnect.Enabled
        End Get
        Set(ByVal value As Boolean)
            If value = True And Connect.Enabled = True Then
                MpiConnect()
            End If
            If value = False And Connect.Enabled = False Then
                ConnectOff_ = 1
                PollSyc_ = PollTime
            End If
        End Set
    End Property
    ''' <summary>
    ''' A change is applied only while Connect is enabled, the address passes NetAdrKontrol and a
    ''' root node exists. The root text is then rebuilt from five values; for example, 2, 19200, 1,
    ''' 100 and 187500 give Mpi Net.'2,19200,1,100,187500,.
    ''' </summary>
    Public Property PcMpiAdress_() As UInt16
        Get
            Return PcAdress
        End Get
        Set(ByVal value As UInt16)
            If Connect.Enabled = False Then Exit Property
            If NetAdrKontrol(value) = False Then
                Exit Property
            End If
            If TreeView1.Nodes.Count > 0 Then
                PcAdress = value
                TreeView1.Nodes(0).Text = "Mpi Net.'" & PcAdress & "," & PcBaudrate & "," & PcPort & "," & PollTime & "," & PlcBaudrate & ","
            End If
        End Set
    End Property
    ''' <summary>
    ''' The network settings live in the root node's text. The setter checks the whole string with
    ''' NetAdrKontrol, writes it, and then calls NetPropertDoldur, as KayitGetir does after loading.
    ''' </summary>
    Public Property NetworkInfo_() As String
        Get
            Return TreeView1.Nodes(0).Text
        End Get
        Set(ByVal value As String)
            If Connect.Enabled = False Then Exit Property
            If NetAdrKontrol(value) = False Then
                Exit Property
            End If
            If TreeView1.Nodes.Count > 0 Then
                TreeView1.Nodes(0).Text = value
                NetPropertDoldur()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Uses the same guard and root text format as PcMpiAdress_, but the baudrate goes through no
    ''' NetAdrKontrol check.
    ''' </summary>
    Public Property PcBaudrate_() As UInt32
        Get
            Return PcBaudrate
        End Get
        Set(ByVal value As UInt32)
            If Connect.Enabled = False Then Exit Property
            If TreeView1.Nodes.Count > 0 Then
                PcBaudrate = value
                TreeView1.Nodes(0).Text = "Mpi Net.'" & PcAdress & "," & PcBaudrate & "," & PcPort & "," & PollTime & "," & PlcBaudrate & ","
            End If
        End Set
    End Property
#End Region
End Class
